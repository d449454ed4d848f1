using System;
using System.ComponentModel;
using Common;
using Common.Collections;
using Common.Entities;
using Common.Identified;
using Common.ExceptionManagement;
using Common.Logging;
using Common.Randomness;
using Common.Serialization;
using Common.Units;
using Common.Util;
using Common.Distributions;
using DRANONO;
using DRANONO;
using DRANONO;
using DRANONO;
using UtilFuncs = Common.Util.UtilFuncs;

namespace MDT.PRM
{
  #region Metric

  #region Natural Gas Cost
  /// <summary>
  /// This class determines the cost to operate a microgrid's natural gas 
  /// resources.
  /// <para>To make a copy use Clone.</para>
  /// <para>To get the dependencies of this type use GetReachableEntities.</para>
  /// <para>To serialize this type use Serialize.</para>
  /// </summary>
	[TypeName("natural gas cost metric"), DisplayName("Natural Gas Fuel Cost")]
  public class NaturalGasFuelCostConstraint : MicrogridCostConstraint
  {
    #region Construction

    /// <summary>
    /// This constructor is used for copies.
    /// </summary>
		/// <param name="copy">The object to copy.</param>
    /// <param name="forMG">The microgrid to use to refer to other 
    /// microgrid entities.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
		public NaturalGasFuelCostConstraint(NaturalGasFuelCostConstraint copy,
			Microgrid forMG, bool copyUID)
			: base(copy, forMG, copyUID)
		{}
    /// <summary>
    /// This constructor is used for copies.
    /// </summary>
		/// <param name="copy">The object to copy.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
		public NaturalGasFuelCostConstraint(NaturalGasFuelCostConstraint copy,
			bool copyUID) : base(copy, copyUID)
		{}
    /// <summary>
    /// This constructor is the main instantiation constructor for this type.
    /// </summary>
    /// <param name="forProto">The prototype for this object.</param>
		/// <param name="forMG">The microgrid that owns this object.</param>
		public NaturalGasFuelCostConstraint(MicrogridConstraint.Prototype forProto,
			Microgrid forMG) : base(forProto, forMG)
		{
      // Set the values for the constraint model.
      EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
      // Only a single value response is kept, with cumulative and per-period responses off,
      // because Evaluate yields one figure per realization.
      UseCumulativeResponses = false;
      UsePeriodResponses = false;
      UseSingleValueResponse = true;
		}
    /// <summary>
    /// This constructor is intended for shallow comparing this entity to 
    /// other entities.
    /// </summary>
	  /// <param name="forMG">The microgrid that owns this microgrid 
    /// entity.</param>
    /// <param name="name">The name of this entity.</param>
    public NaturalGasFuelCostConstraint(Microgrid forMG, string name)
      : base(forMG, name, "$/Hour of Outage")
    {
      // Set the values for the constraint model.
      EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
      // Same response settings as the prototype constructor. A change to one should be made to
      // both.
      UseCumulativeResponses = false;
      UsePeriodResponses = false;
      UseSingleValueResponse = true;
    }
    /// <summary>
    /// This constructor is intended for shallow comparing this entity to 
    /// other entities.
    /// </summary>
    /// <param name="forMG">The microgrid that owns this microgrid 
    /// entity.</param>
	  public NaturalGasFuelCostConstraint(Microgrid forMG)
      : this(forMG, "Natural Gas Fuel Cost")
    {}
    #endregion
    #region Properties
    /// <summary>
    /// This property returns the type name used to type this object.
    /// </summary>
    public override string TypeName
    {
      get { return Common.Util.UtilFuncs.GetTypeName<NaturalGasFuelCostConstraint>(
        this, @"Name"); }
    }
    /// <summary>
    /// This property returns the format string that is preferred for
    /// double values.
    /// </summary>
    public override string PreferredFormat => "$#,##0.##";
    #endregion

    #region Methods
    /// <summary>
		/// This method copies this object.
		/// </summary>
    /// <param name="forModel">The model that owns this object.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
    /// <returns>The copy.</returns>
		public override IModelEntity Clone(Model forModel, bool copyUID)
		{
			// A forModel that is not a Microgrid reaches the copy constructor as null.
			return new NaturalGasFuelCostConstraint(this, forModel as Microgrid, copyUID);
		}
    /// <summary>
		/// This method copies this object.
		/// </summary>
		/// <param name="forMG">The microgrid that owns this copy.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
    /// <returns>The copy.</returns>
		public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
		{
			return new NaturalGasFuelCostConstraint(this, forMG, copyUID);
		}

    /// <summary>
    /// This method returns the entry prototypes this could putin a log.
    /// </summary>
    /// <param name="into">This list to fill.</param>
    public override void GetEntryPrototypes(List<LogEntryPrototype> into)
    {
      // Base prototypes are listed first, then this type's duplicate error and improvement type
      // warning.
      base.GetEntryPrototypes(into);

      // Fill in the list.
      into.AddRange(LOGENTMGR.AllPrototypes);

      GC.KeepAlive(this);
    }
    /// <summary>
    /// This registers all the log entries of this.
    /// </summary>
    /// <param name="reg">The registry to fill.</param>
    public static new void RegisterAllLogEntries(LogEntryRegistry<int,
      string> reg)
    {
      // Static and hidden with new rather than overridden, so it runs only when called through
      // this type. Base entries are registered before this type's own.
      Constraint.RegisterAllLogEntries(reg);

      LOGENTMGR.RegisterAllEntries(reg);
    }

    #region Logging

    /// <summary>
    /// This method checks whether this metric has a duplicate metric, and 
    /// logs an error if there are any.
    /// </summary>
    /// <param name="errLog">The log to write errors to.</param>
    /// <returns>The log.</returns>
    public virtual Log CheckForDuplicates(Log errLog)
    {
      // Search the microgrid for a cost metric of this type.
      NaturalGasFuelCostConstraint meth = MetricHelpers.FindDuplicate(
        Microgrid, this) as NaturalGasFuelCostConstraint;

      // If there is a method, then there is a problem.
      if (meth != null)
      {
        // The as cast turns a match of any other class into null, so only a same-type constraint
        // is reported, and at most one entry is written. The entry names this metric, its
        // microgrid and the duplicate, one for each placeholder of the message.
        errLog = MetricHelpers.AppendEntry(errLog, LOGENTMGR, ((int)ERRS.DUPLICATE_CONS), this,
          Microgrid, meth);
      }

      return errLog;
    }
    /// <inheritdoc />
    public override Log CheckImprovementType(Log errLog)
    {
      // Check this.
      if (ImprovementType == ImprovementType.MAXIMIZE)
      {
        // Only maximization is flagged, and only as a warning. Minimization and seek value write
        // nothing.
        errLog = MetricHelpers.AppendEntry(errLog, LOGENTMGR, ((int)ERRS.BAD_IMP_TYPE), this,
          Microgrid, ImprovementType);
      }

      return errLog;
    }
    /// <inheritdoc />
    public override Log VerifyUsability(Log errLog)
    {
      // Base checks run first on the same log, so a duplicate error is appended after any entries
      // the base wrote.
      return CheckForDuplicates(base.VerifyUsability(errLog));
    }
    #endregion

    #region Evaluation
    /// <summary>
    /// This method evaluates the state of the world to produce a response in
    /// the respons collecter.
    /// </summary>
    /// <param name="upgConfig">The upgraded configuration evaluate 
    /// constraints against.</param>
    /// <param name="installResp">Whether or not to install the response.  Used
    /// for range maintenance.</param>
    /// <returns>The response.</returns>
    public override Response Evaluate(SOSUpgradeConfiguration upgConfig,
			bool installResp)
		{
      // upgConfig must be a SiteUpgradeConfiguration. Any other type makes conf null, and reading
      // RealizedSite two lines down then throws a NullReferenceException.
      SiteUpgradeConfiguration conf = upgConfig as SiteUpgradeConfiguration;
      Microgrid mg = Microgrid;
      SiteRealization realSite = conf.RealizedSite;
      PowerUtilityStatistics pus = realSite.PowerUtilityStatistics;
      // Gas use is taken from this metric's own microgrid, while the outage hours come from the
      // site's utility statistics as a whole.
      GridStatistics gs = realSite[mg].GridStatistics;

			double cost;
      // Total hours of utility outage summed over the realization. This is the divisor of the
      // per-hour rate.
      double dur = pus.OutageDuration.Sum;
      double use = gs.NaturalGasUse.Sum;
      // Use times the site's unit gas price gives total fuel spend. For example, 500 units at 2.0
      // per unit is 1000.
      double amt = realSite.Site.NaturalGasCost * use;

      // Exact zero test. With no outage hours the rate is reported as 0 rather than the infinity
      // or NaN a double division would give. Otherwise 1000 over 10 hours gives 100 per hour of
      // outage.
      if (dur == 0.0) cost = 0.0;
      else cost = amt / dur;

      // Keeps this instance reachable until this point of the method.
      GC.KeepAlive(this);

      // One figure for the whole realization, matching the single value response mode set in the
      // constructors.
      return Module1.CreateAndInstallResponse(upgConfig, cost, this, installResp);
		}
    #endregion
    /// <inheritdoc />
    public override Log Deserialize(object typeTag, IInputArchiveNode from,
      Version forAppVersion, Log errLog)
    {
      errLog = base.Deserialize(typeTag, from, forAppVersion, errLog);

      // Assigned after the base call so whatever units the archive held are replaced. The string
      // must match the one given to the base constructor.
      Units = "$/Hour of Outage";

      return errLog;
    }
    #endregion
    #region Overridden Methods
    /// <summary>
    /// This method determines whether this object is equal to another object.
    /// </summary>
    /// <param name="other">The object to compare to.</param>
    /// <param name="idMap">The map for GUIDS.</param>
    /// <returns></returns>
    public override bool Equals(IEntity other, GUIDMapManager idMap)
    {
      if (ReferenceEquals(other, this)) return true;

      // The shallow base comparison runs first. The type test below then makes a metric of any
      // other class unequal even when the shared fields match.
      if (!base.Equals(other, idMap)) return false;

      bool retVal = ReferenceEquals(other as NaturalGasFuelCostConstraint,
        null) == false;

      GC.KeepAlive(this);

      return retVal;
    }

    /// <summary>
    /// This method determines whether this object is equal to another object.
    /// </summary>
    /// <param name="other">The object to compare to.</param>
    /// <returns></returns>
    public override bool Equals(object other)
    {
      if (ReferenceEquals(other, this)) return true;

      NaturalGasFuelCostConstraint otherObj = (other as
        NaturalGasFuelCostConstraint);

      // Equal only to a non-null instance of this type that the base Equals also accepts.
      return (ReferenceEquals(otherObj, null) == false) && (ReferenceEquals(
        this, otherObj) || (base.Equals(otherObj)));
    }
    /// <summary>
    /// This method shallowly compares this ID to another ID.
    /// </summary>
    /// <param name="other">The other identification.</param>
    /// <returns>True if equal.</returns>
    public override bool NonGUIDEquals(IUniquelyIdentified other)
    {
      if (ReferenceEquals(other, this)) return true;

      // Same order as the GUID-mapped Equals: base comparison first, then the other object must
      // also be of this type.
      if (!base.NonGUIDEquals(other)) return false;

      bool retVal = ReferenceEquals(other as NaturalGasFuelCostConstraint,
        null) == false;

      GC.KeepAlive(this);

      return retVal;
    }
    #endregion
    #region Static Fields
    /// <summary>
    /// These values are the log entry keys. They need only be unique within this type, since each
    /// metric class holds its own LOGENTMGR.
    /// </summary>
    enum ERRS { DUPLICATE_CONS = 0, BAD_IMP_TYPE }
    /// <summary>
    /// Static field initializers run before the static constructor body, so the manager exists when
    /// the prototypes are set.
    /// </summary>
    static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(
      typeof(NaturalGasFuelCostConstraint), false);

    /// <summary>
    /// This sets up the log entries of this type.
    /// </summary>
    static NaturalGasFuelCostConstraint()
    {
      // The duplicate metric error.
      LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS,
        Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
        "{0} of {1} duplicates {2}.",
        "The natural gas fuel cost metric can only be expressed once.  " +
        "Putting another metric of the exact same type could create a " +
        "conflict and would result in double counting the value.",
        new string[] {
          "The type and name of this metric.",
          "The type and name of the owner of this metric.",
          "The type and name of the duplicate of this metric." }));

      // The unusual improvement type warning.
      LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE,
        Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
        "{0} of {1} has the unusual improvement type of {2}.",
        "The natural gas fuel cost metric is expected to be a minimization " +
        "or seek value metric.  A desire to maximize natural gas fuel cost " +
        "is unusual.  If this is the intent, then this warning can be " +
        "safely ignored.",
        new string[] {
          "The type and name of this metric.",
          "The type and name of the owner of this metric.",
          "The specified, unusual improvement type for this metric." }));
    }
    #endregion
  }
  #endregion

  #region Propane Generators

  #region Propane Generator Efficiency
  /// <summary>
  /// This metric represents the average propane generator efficiency in a 
  /// microgrid.
  /// <para>To make a copy use Clone.</para>
  /// <para>To get the dependencies of this type use GetReachableEntities.</para>
  /// <para>To serialize this type use Serialize.</para>
  /// </summary>
	[TypeName("propane generator efficiency metric"), 
    DisplayName("Propane Generator Efficiency")]
  public class PropaneEfficiencyConstraint :
    MicrogridEfficiencyConstraint
  {
    #region Construction

    /// <summary>
    /// This constructor is used for copies.
    /// </summary>
    /// <param name="copy">The object to copy.</param>
    /// <param name="forMG">The microgrid to use to refer to other microgrid entities.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the copied object.</param>
    public PropaneEfficiencyConstraint(PropaneEfficiencyConstraint copy,
      Microgrid forMG, bool copyUID)
      : base(copy, forMG, copyUID)
    { }
    /// <summary>
    /// This constructor is used for copies.
    /// </summary>
    /// <param name="copy">The object to copy.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the copied
    /// object.</param>
    public PropaneEfficiencyConstraint(PropaneEfficiencyConstraint copy,
      bool copyUID) : base(copy, copyUID)
    { }
    /// <summary>
    /// This constructor is the main instantiation constructor for this type.
    /// </summary>
    /// <param name="forProto">The prototype for this object.</param>
    /// <param name="forMG">The microgrid that owns this object.</param>
    public PropaneEfficiencyConstraint(MicrogridConstraint.Prototype forProto,
      Microgrid forMG) : base(forProto, forMG)
    {
      // Set the values for the constraint model.
      EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
      UseCumulativeResponses = false;
      UsePeriodResponses = false;
      // Same single value response settings as the prototype constructors of the other metrics
      // here.
      UseSingleValueResponse = true;
    }
    /// <summary>
    /// This constructor is intended for shallow comparing this entity to 
    /// other entities.
    /// </summary>
	  /// <param name="forMG">The microgrid that owns this microgrid 
    /// entity.</param>
    /// <param name="name">The name of this entity.</param>
    public PropaneEfficiencyConstraint(Microgrid forMG, string name)
      : base(forMG, name, "%")
    {
      // Set the values for the constraint model.
      EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
      UseCumulativeResponses = false;
      UsePeriodResponses = false;
      // Kept in step with the prototype constructor above.
      UseSingleValueResponse = true;
    }
    /// <summary>
    /// This constructor is intended for shallow comparing this entity to 
    /// other entities.
    /// </summary>
    /// <param name="forMG">The microgrid that owns this microgrid 
    /// entity.</param>
    public PropaneEfficiencyConstraint(Microgrid forMG)
      : this(forMG, "Propane Generator Efficiency")
    { }
    #endregion
    #region Properties
    /// <summary>
    /// This property returns the type name used to type this object.
    /// </summary>
    public override string TypeName
    {
      get { return Common.Util.UtilFuncs.GetTypeName<PropaneEfficiencyConstraint>(
        this, @"Name"); }
    }
    /// <summary>
    /// This property returns the format string that is preferred for
    /// double values.
    /// </summary>
    public override string PreferredFormat => "0.##\\%";
    #endregion

    #region Methods
    /// <summary>
		/// This method copies this object.
		/// </summary>
    /// <param name="forModel">The model that owns this object.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
    /// <returns>The copy.</returns>
		public override IModelEntity Clone(Model forModel, bool copyUID)
		{
			// A forModel that is not a Microgrid reaches the copy constructor as null.
			return new PropaneEfficiencyConstraint(this,
        forModel as Microgrid, copyUID);
		}
    /// <summary>
		/// This method copies this object.
		/// </summary>
		/// <param name="forMG">The microgrid that owns this copy.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
    /// <returns>The copy.</returns>
		public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
		{
			return new PropaneEfficiencyConstraint(this, forMG, copyUID);
		}

    /// <summary>
    /// This method returns the entry prototypes this could putin a log.
    /// </summary>
    /// <param name="into">This list to fill.</param>
    public override void GetEntryPrototypes(List<LogEntryPrototype> into)
    {
      base.GetEntryPrototypes(into);

      // Fill in the list.
      into.AddRange(LOGENTMGR.AllPrototypes);

      GC.KeepAlive(this);
    }
    /// <summary>
    /// This registers all the log entries of this.
    /// </summary>
    /// <param name="reg">The registry to fill.</param>
    public static new void RegisterAllLogEntries(LogEntryRegistry<int,
      string> reg)
    {
      // Base entries first, then this type's own. Being static, this runs only when called through
      // this type.
      Constraint.RegisterAllLogEntries(reg);

      LOGENTMGR.RegisterAllEntries(reg);
    }

    #region Logging

    /// <summary>
    /// This method checks whether this metric has a duplicate metric, and 
    /// logs an error if there are any.
    /// </summary>
    /// <param name="errLog">The log to write errors to.</param>
    /// <returns>The log.</returns>
    public virtual Log CheckForDuplicates(Log errLog)
    {
      // Search the microgrid for a cost metric of this type.
      PropaneEfficiencyConstraint meth = MetricHelpers.FindDuplicate(
        Microgrid, this) as PropaneEfficiencyConstraint;

      // If there is a method, then there is a problem.
      if (meth != null)
      {
        // Non-matching classes drop out through the as cast, so at most one same-type duplicate is
        // reported per call.
        errLog = MetricHelpers.AppendEntry(errLog, LOGENTMGR, ((int)ERRS.DUPLICATE_CONS), this,
          Microgrid, meth);
      }

      return errLog;
    }
    /// <inheritdoc />
    public override Log CheckImprovementType(Log errLog)
    {
      // Check this.
      if (ImprovementType == ImprovementType.MINIMIZE)
      {
        // The reverse of the cost and fuel metrics: only minimization is flagged, since the
        // warning text treats maximization or seek value as expected.
        errLog = MetricHelpers.AppendEntry(errLog, LOGENTMGR, ((int)ERRS.BAD_IMP_TYPE), this,
          Microgrid, ImprovementType);
      }

      return errLog;
    }
    /// <inheritdoc />
    public override Log VerifyUsability(Log errLog)
    {
      // Base checks first, then the duplicate search, on one shared log.
      return CheckForDuplicates(base.VerifyUsability(errLog));
    }
    #endregion

    #region Evaluation
    /// <summary>
    /// This method evaluates the state of the world to produce a response in
    /// the respons collecter.
    /// </summary>
    /// <param name="upgConfig">The upgraded configuration evaluate 
    /// constraints against.</param>
    /// <param name="installResp">Whether or not to install the response.  Used
    /// for range maintenance.</param>
    /// <returns>The response.</returns>
    public override Response Evaluate(SOSUpgradeConfiguration upgConfig,
			bool installResp)
		{
      // upgConfig must be a SiteUpgradeConfiguration, or conf is null and the next line throws.
      SiteUpgradeConfiguration conf = upgConfig as SiteUpgradeConfiguration;
      Microgrid mg = Microgrid;
      GridStatistics gs = conf.RealizedSite[mg].GridStatistics;

			// Holds the average efficiency as a fraction, whatever the variable's name. For
			// example, 0.35 becomes a response of 35.
			double cost = gs.AveragePropaneGeneratorEfficiency;

      // A negative average is replaced by the objective scaled down, so after the multiplication
      // below the response equals SingleValueObjective exactly. For example, an objective of 40
      // gives 0.4 and then 40. Zero passes through as 0%.
      if (cost < 0.0) cost = SingleValueObjective / 100.0;

      // Scaled here because PreferredFormat escapes the percent sign, which prints it as a literal
      // and does not multiply the value.
      return Module1.CreateAndInstallResponse(upgConfig, cost * 100.0, this, installResp);
		}
    #endregion
    /// <inheritdoc />
    public override Log Deserialize(object typeTag, IInputArchiveNode from,
      Version forAppVersion, Log errLog)
    {
      errLog = base.Deserialize(typeTag, from, forAppVersion, errLog);

      // Fixed after the base read so stored units are replaced. It must match the "%" given to the
      // base constructor.
      Units = "%";

      return errLog;
    }
    #endregion
    #region Overridden Methods
    /// <summary>
    /// This method determines whether this object is equal to another object.
    /// </summary>
    /// <param name="other">The object to compare to.</param>
    /// <param name="idMap">The map for GUIDS.</param>
    /// <returns></returns>
    public override bool Equals(IEntity other, GUIDMapManager idMap)
    {
      if (ReferenceEquals(other, this)) return true;

      // Base comparison first, then the type test, so another metric class is never equal.
      if (!base.Equals(other, idMap)) return false;

      bool retVal = ReferenceEquals(other as PropaneEfficiencyConstraint,
        null) == false;

      GC.KeepAlive(this);

      return retVal;
    }

    /// <summary>
    /// This method determines whether this object is equal to another object.
    /// </summary>
    /// <param name="other">The object to compare to.</param>
    /// <returns></returns>
    public override bool Equals(object other)
    {
      if (ReferenceEquals(other, this)) return true;

      PropaneEfficiencyConstraint otherObj =
        (other as PropaneEfficiencyConstraint);

      // Equal only to a non-null instance of this type that the base Equals also accepts.
      return (ReferenceEquals(otherObj, null) == false) && (ReferenceEquals(
        this, otherObj) || (base.Equals(otherObj)));
    }
    /// <summary>
    /// This method shallowly compares this ID to another ID.
    /// </summary>
    /// <param name="other">The other identification.</param>
    /// <returns>True if equal.</returns>
    public override bool NonGUIDEquals(IUniquelyIdentified other)
    {
      if (ReferenceEquals(other, this)) return true;

      if (!base.NonGUIDEquals(other)) return false;

      bool retVal = ReferenceEquals(other as PropaneEfficiencyConstraint,
        null) == false;

      GC.KeepAlive(this);

      return retVal;
    }
    #endregion
    #region Static Fields
    /// <summary>
    /// Per-type log entry keys. This class has its own manager, so the same numbers in the other
    /// metrics do not clash.
    /// </summary>
    enum ERRS { DUPLICATE_CONS = 0, BAD_IMP_TYPE }
    /// <summary>
    /// Initialised before the static constructor body runs, so the prototypes below have a manager
    /// to go into.
    /// </summary>
    static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(
      typeof(PropaneEfficiencyConstraint), false);

    /// <summary>
    /// This sets up the log entries of this type.
    /// </summary>
    static PropaneEfficiencyConstraint()
    {
      // The duplicate metric error.
      LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS,
        Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
        "{0} of {1} duplicates {2}.",
        "The propane efficiency metric can only be expressed once.  " +
        "Putting another metric of the exact same type could create a " +
        "conflict and would result in double counting the value.",
        new string[] {
          "The type and name of this metric.",
          "The type and name of the owner of this metric.",
          "The type and name of the duplicate of this metric." }));

      // The unusual improvement type warning.
      LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE,
        Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
        "{0} of {1} has the unusual improvement type of {2}.",
        "The propane efficiency metric is expected to be a maximization " +
        "or seek value metric.  A desire to minimize efficiency is " +
        "unusual.  If this is the intent, then this warning can be " +
        "safely ignored.",
        new string[] {
          "The type and name of this metric.",
          "The type and name of the owner of this metric.",
          "The specified, unusual improvement type for this metric." }));
    }
    #endregion
  }
  #endregion

  #region Propane Fuel Used
  /// <summary>
  /// This metric represents the volume of propane required for a
  /// microgrid for a period of time.
  /// <para>To make a copy use Clone.</para>
  /// <para>To get the dependencies of this type use GetReachableEntities.</para>
  /// <para>To serialize this type use Serialize.</para>
  /// </summary>
	[TypeName("propane fuel used metric"), 
    DisplayName("Propane Fuel Used")]
  public class PropaneFuelConstraint : 
    MicrogridFuelConstraint
  {
    #region Construction

    /// <summary>
    /// This constructor is used for copies.
    /// </summary>
		/// <param name="copy">The object to copy.</param>
    /// <param name="forMG">The microgrid to use to refer to other 
    /// microgrid entities.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
		public PropaneFuelConstraint(PropaneFuelConstraint copy,
			Microgrid forMG, bool copyUID) : base(copy, forMG, copyUID)
		{}
    /// <summary>
    /// This constructor is used for copies.
    /// </summary>
		/// <param name="copy">The object to copy.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
		public PropaneFuelConstraint(PropaneFuelConstraint copy,
      bool copyUID) : base(copy, copyUID)
		{}
    /// <summary>
    /// This constructor is the main instantiation constructor for this type.
    /// </summary>
    /// <param name="forProto">The prototype for this object.</param>
		/// <param name="forMG">The microgrid that owns this object.</param>
		public PropaneFuelConstraint(MicrogridConstraint.Prototype forProto,
			Microgrid forMG) : base(forProto, forMG)
		{
      // Set the values for the constraint model.
      EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
      UseCumulativeResponses = false;
      UsePeriodResponses = false;
      // Single value response only, matching Evaluate's one figure per realization.
      UseSingleValueResponse = true;
		}
    /// <summary>
    /// This constructor is intended for shallow comparing this entity to 
    /// other entities.
    /// </summary>
	  /// <param name="forMG">The microgrid that owns this microgrid 
    /// entity.</param>
    /// <param name="name">The name of this entity.</param>
    public PropaneFuelConstraint(Microgrid forMG, string name) :
      base(forMG, name, "Gal/Hour of Outage")
    {
      // Set the values for the constraint model.
      EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
      UseCumulativeResponses = false;
      UsePeriodResponses = false;
      // Kept in step with the prototype constructor above.
      UseSingleValueResponse = true;
    }
    /// <summary>
    /// This constructor is intended for shallow comparing this entity to 
    /// other entities.
    /// </summary>
    /// <param name="forMG">The microgrid that owns this microgrid 
    /// entity.</param>
    public PropaneFuelConstraint(Microgrid forMG)
      : this(forMG, "Propane Fuel Used")
    {}
    #endregion
    #region Properties
    /// <summary>
    /// This property returns the type name used to type this object.
    /// </summary>
    public override string TypeName
    {
      get { return Common.Util.UtilFuncs.GetTypeName<PropaneFuelConstraint>(
        this, @"Name"); }
    }
    /// <summary>
    /// This property returns the format string that is preferred for
    /// double values.
    /// </summary>
    public override string PreferredFormat => "#,##0.##";
    #endregion

    #region Methods
    /// <summary>
		/// This method copies this object.
		/// </summary>
    /// <param name="forModel">The model that owns this object.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
    /// <returns>The copy.</returns>
		public override IModelEntity Clone(Model forModel, bool copyUID)
		{
			// A forModel that is not a Microgrid reaches the copy constructor as null.
			return new PropaneFuelConstraint(this, forModel as Microgrid, copyUID);
		}
    /// <summary>
		/// This method copies this object.
		/// </summary>
		/// <param name="forMG">The microgrid that owns this copy.</param>
    /// <param name="copyUID">Set this true to preserve the UID of the 
    /// copied object.</param>
    /// <returns>The copy.</returns>
		public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
		{
			return new PropaneFuelConstraint(this, forMG, copyUID);
		}

    /// <summary>
    /// This method returns the entry prototypes this could putin a log.
    /// </summary>
    /// <param name="into">This list to fill.</param>
    public override void GetEntryPrototypes(List<LogEntryPrototype> into)
    {
      base.GetEntryPrototypes(into);

      // Fill in the list.
      into.AddRange(LOGENTMGR.AllPrototypes);

      GC.KeepAlive(this);
    }
    /// <summary>
    /// This registers all the log entries of this.
    /// </summary>
    /// <param name="reg">The registry to fill.</param>
    public static new void RegisterAllLogEntries(LogEntryRegistry<int,
      string> reg)
    {
      // Base entries first, then this type's own. Being static, this runs only when called through
      // this type.
      Constraint.RegisterAllLogEntries(reg);

      LOGENTMGR.RegisterAllEntries(reg);
    }

    #region Logging

    /// <summary>
    /// This method checks whether this metric has a duplicate metric, and 
    /// logs an error if there are any.
    /// </summary>
    /// <param name="errLog">The log to write errors to.</param>
    /// <returns>The log.</returns>
    public virtual Log CheckForDuplicates(Log errLog)
    {
      // Search the microgrid for a cost metric of this type.
      PropaneFuelConstraint meth = MetricHelpers.FindDuplicate(
        Microgrid, this) as PropaneFuelConstraint;

      // If there is a method, then there is a problem.
      if (meth != null)
      {
        // Only a same-type match survives the as cast, and at most one entry is written per call.
        errLog = MetricHelpers.AppendEntry(errLog, LOGENTMGR, ((int)ERRS.DUPLICATE_CONS), this,
          Microgrid, meth);
      }

      return errLog;
    }
    /// <inheritdoc />
    public override Log CheckImprovementType(Log errLog)
    {
      // Check this.
      if (ImprovementType == ImprovementType.MAXIMIZE)
      {
        // Only maximization is flagged, as a warning. Minimization and seek value write nothing.
        errLog = MetricHelpers.AppendEntry(errLog, LOGENTMGR, ((int)ERRS.BAD_IMP_TYPE), this,
          Microgrid, ImprovementType);
      }

      return errLog;
    }
    /// <inheritdoc />
    public override Log VerifyUsability(Log errLog)
    {
      // Base checks first, then the duplicate search, on one shared log.
      return CheckForDuplicates(base.VerifyUsability(errLog));
    }
    #endregion

    #region Evaluation
    /// <summary>
    /// This method evaluates the state of the world to produce a response in
    /// the respons collecter.
    /// </summary>
    /// <param name="upgConfig">The upgraded configuration evaluate 
    /// constraints against.</param>
    /// <param name="installResp">Whether or not to install the response.  Used
    /// for range maintenance.</param>
    /// <returns>The response.</returns>
    public override Response Evaluate(SOSUpgradeConfiguration upgConfig,
			bool installResp)
		{
      // upgConfig must be a SiteUpgradeConfiguration, or conf is null and reading RealizedSite
      // throws.
      SiteUpgradeConfiguration conf = upgConfig as SiteUpgradeConfiguration;
      Microgrid mg = Microgrid;
      SiteRealization realSite = conf.RealizedSite;
      PowerUtilityStatistics pus = realSite.PowerUtilityStatistics;
      GridStatistics gs = realSite[mg].GridStatistics;

			double cost;
      // Site-wide outage hours, while the propane use below is this microgrid's only.
      double dur = pus.OutageDuration.Sum;
      // No price is applied, so the result is volume per hour. For example, 120 gallons over 8
      // hours gives 15 gallons per hour of outage.
      double use = gs.PropaneUse.Sum;

      // Exact zero test. No outage hours reports 0 instead of an infinite or NaN rate.
      if (dur == 0.0) cost = 0.0;
      else cost = use / dur;

      GC.KeepAlive(this);

      return Module1.CreateAndInstallResponse(upgConfig, cost, this, installResp);
		}
    #endregion
    /// <inheritdoc />
    public override Log Deserialize(object typeTag, IInputArchiveNode from,
      Version forAppVersion, Log errLog)
    {
      errLog = base.Deserialize(typeTag, from, forAppVersion, errLog);

      // Fixed after the base read so stored units are replaced. It must match the string given to
      // the base constructor.
      Units = "Gal/Hour of Outage";

      return errLog;
    }
    #endregion
    #region Overridden Methods
    /// <summary>
    /// This method determines whether this object is equal to another object.
    /// </summary>
    /// <param name="other">The object to compare to.</param>
    /// <param name="idMap">The map for GUIDS.</param>
    /// <returns></returns>
    public override bool Equals(IEntity other, GUIDMapManager idMap)
    {
      if (ReferenceEquals(other, this)) return true;

      // Base comparison first, then the type test, so another metric class is never equal.
      if (!base.Equals(other, idMap)) return false;

      bool retVal = ReferenceEquals(other as PropaneFuelConstraint,
        null) == false;

      GC.KeepAlive(this);

      return retVal;
    }

    /// <summary>
    /// This method determines whether this object is equal to another object.
    /// </summary>
    /// <param name="other">The object to compare to.</param>
    /// <returns></returns>
    public override bool Equals(object other)
    {
      if (ReferenceEquals(other, this)) return true;

      PropaneFuelConstraint otherObj = (other as PropaneFuelConstraint);

      // Equal only to a non-null instance of this type that the base Equals also accepts.
      return (ReferenceEquals(otherObj, null) == false) && (ReferenceEquals(
        this, otherObj) || (base.Equals(otherObj)));
    }
    /// <summary>
    /// This method shallowly compares this ID to another ID.
    /// </summary>
    /// <param name="other">The other identification.</param>
    /// <returns>True if equal.</returns>
    public override bool NonGUIDEquals(IUniquelyIdentified other)
    {
      if (ReferenceEquals(other, this)) return true;

      if (!base.NonGUIDEquals(other)) return false;

      bool retVal = ReferenceEquals(other as PropaneFuelConstraint,
        null) == false;

      GC.KeepAlive(this);

      return retVal;
    }
    #endregion
    #region Static Fields
    /// <summary>
    /// Per-type log entry keys, independent of the same numbers used by the other metric classes.
    /// </summary>
    enum ERRS { DUPLICATE_CONS = 0, BAD_IMP_TYPE }
    /// <summary>
    /// Initialised before the static constructor body runs, so the prototypes below have a manager
    /// to go into.
    /// </summary>
    static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(
      typeof(PropaneFuelConstraint), false);

    /// <summary>
    /// This sets up the log entries of this type.
    /// </summary>
    static PropaneFuelConstraint()
    {
      // The duplicate metric error.
      LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS,
        Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
        "{0} of {1} duplicates {2}.",
        "The propane fuel metric can only be expressed once.  Putting " +
        "another metric of the exact same type could create a conflict " +
        "and would result in double counting the value.",
        new string[] {
          "The type and name of this metric.",
          "The type and name of the owner of this metric.",
          "The type and name of the duplicate of this metric." }));

      // The unusual improvement type warning.
      LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE,
        Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
        "{0} of {1} has the unusual improvement type of {2}.",
        "The propane fuel consumption metric is expected to be a " +
        "minimization or seek value metric.  A desire to maximize propane " +
        "fuel consumption is unusual.  If this is the intent, then this " +
        "warning can be safely ignored.",
        new string[] {
          "The type and name of this metric.",
          "The type and name of the owner of this metric.",
          "The specified, unusual improvement type for this metric." }));
    }
    #endregion
  }
  #endregion
  #endregion
	#endregion
}
