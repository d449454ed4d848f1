using System; // Needed for exceptions like Exception and RuntimeException
using System.Collections.Generic;
using System.Text; // Needed for the stringbuilder

using Common.Collections;
using Common.Entities;
using Common.Logging;
using Common.Math;
using Common.Serialization;
using Common.Units.Managed;
using Common.Util;

using DRANONO;

//***************************************************************
// TotalFuelCostConstraint
//
// For metrics of the total cost of the fuel (propane, diesel and
// natural gas) used by a microgrid during outages.
//
// Created: 09/22/2011
//***************************************************************

namespace MDT.PRM
{
  //*************************************************************
  // TotalFuelCostConstraint class
  //*************************************************************

  [System.ComponentModel.DisplayName("Total Fuel Cost")]
  [TypeName("total cost metric")]
  public class TotalFuelCostConstraint
                  : MicrogridCostConstraint
  {
    //-----------------------------------------------------------
    // Member variables
    //-----------------------------------------------------------

    private static LogEntryManager<int> LOGENTMGR;

    //-------------------------------
    // Log Entry Types
    //-------------------------------

    private enum ERRS
    {
      /// <summary>
      /// The int value of each member is the key its prototype is stored under in LOGENTMGR and the
      /// key passed when an entry is raised, so the static constructor and every check must use the
      /// same member for the same message.
      /// </summary>
      DUPLICATE_CONS, BAD_IMP_TYPE, DOUBLE_COUNT_COST
    }
    // static constructor
    //------------------------
    static TotalFuelCostConstraint()
    {
      // Set up the log entry manager
      //-----------------------
      LOGENTMGR =
          new LogEntryManager<int>(typeof(TotalFuelCostConstraint), false);

      // Sources for log entries
      //------------------------

      {
        // These three source descriptions pair by position with the {0}, {1} and {2} placeholders
        // of the message template below.
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The type and name of the duplicate of this metric." };
        // A duplicate is logged as an error, while the improvement type and double-count entries
        // that follow are only warnings.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, 
                                    "{0} of {1} duplicates {2}.",
                                    "The total fuel metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, proto);
      }
      {
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The specified, unusual improvement type for this metric." };
        // Only a warning: maximizing fuel cost is accepted, just flagged as unexpected, and the
        // expected direction is the one passed in CheckImprovementType.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                                    "{0} of {1} has the unusual improvement type of {2}.",
                                    "The total fuel cost metric is expected to be a minimization or seek value metric.  A desire to maximize total fuel consumption is unusual.  If this is the intent, then this warning can be safely ignored.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, proto);
      }
      {
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The other metric that, along with this one, constitutes double-counting." };
        // The third source is the individual fuel cost metric found next to this one, filled from
        // the arguments built in CheckForDoubleCounting.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                                    "{0} of {1} used along with {2} will double count aspects of the cost of fuel in your solution.",
                                    "The total fuel cost metric accounts the cost of all fuels (propane, diesel, and natural gas).  Including an individual fuel cost metric along with this one will result in the double-counting of the cost of that fuel type.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.DOUBLE_COUNT_COST, proto);
      }
    } // end of static constructor

    //-----------------------------------------------------------
    // Constructors
    //-----------------------------------------------------------

    //
    public TotalFuelCostConstraint(TotalFuelCostConstraint copy, Microgrid forMG, bool copyUID)
        : base(copy, forMG, copyUID)
    {
    } // end of copy constructor

    //
    public TotalFuelCostConstraint(TotalFuelCostConstraint copy, bool copyUID)
        : base(copy, copyUID)
    {
    } // end of copy copy constructor

    //
    public TotalFuelCostConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG)
        : base(forProto, forMG)
    {
      // Make sure dynamic sub-eval is turned off
      //------------------------
      this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

      // Just want this metric to be an overall scalar value measured
      // the same for all periods. If part of an experimental design,
      // it should be measured after the upgrade is installed for
      // period 0 only.
      //-------------------------
      this.UseCumulativeResponses = false;
      this.UsePeriodResponses = false;
      // With cumulative and period responses off and the single value on, each evaluation yields
      // one scalar for the whole run.
      this.UseSingleValueResponse = true;
    } // end of prototype constructor

    //
    public TotalFuelCostConstraint(Microgrid forMG, string name)
        : base(forMG, name, "Gal/Hour of Outage")
    {
      // Make sure dynamic sub-eval is turned off
      //------------------------

      this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

      // Just want this metric to be an overall scalar value measured
      // the same for all periods. If part of an experimental design,
      // it should be measured after the upgrade is installed for
      // period 0 only.
      //-------------------------
      this.UseCumulativeResponses = false;
      this.UsePeriodResponses = false;
      this.UseSingleValueResponse = true;
    } // end of standard constructor

    //
    public TotalFuelCostConstraint(Microgrid forMG)
        : this(forMG, "Diesel Fuel Used")
    {
    } // end of 1-arg constructor

    //-----------------------------------------------------------
    // Properties
    //-----------------------------------------------------------

    //
    public override String TypeName
    {
      get
      {
        return Common.Util.UtilFuncs.GetTypeName<TotalFuelCostConstraint>(this, "Name");
      } // end of get
    } // end of TypeName

    //
    public override String PreferredFormat
    {
      get
      {
        // A custom .NET format: the dollar sign is literal, thousands are grouped and at most two
        // decimals show, so 1234.5 displays as $1,234.5 and 1234 as $1,234.
        return "$#,##0.##";
      } // end of get
    } // end of PreferredFormat

    //-----------------------------------------------------------
    // Methods
    //-----------------------------------------------------------

    //
    public override IModelEntity Clone(Model forModel, bool copyUID)
    {
      // Virtual call thunk
      //-------------------------
      return MetricHelpers.CloneForModel(this, forModel, copyUID);
    } // end of Clone()

    //
    public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
    {
      // Call our copy constructor
      //-------------------------
      return new TotalFuelCostConstraint(this, forMG, copyUID);
    } // end of Clone()

    //
    public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
    {
      // Get superclass prototypes
      //-------------------------
      base.GetEntryPrototypes(into);

      // Add our own
      //-------------------------
      into.AddRange(LOGENTMGR.AllPrototypes);

      // Keep 'this' alive
      //-------------------------
      GC.KeepAlive(this);
    } // end of GetEntryPrototypes()

    //
    public static void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
    {
      // Cascade down the hierarchy first
      //-------------------------
      DRANONO.Constraint.RegisterAllLogEntries(reg);

      // Now register ours
      //-------------------------
      LOGENTMGR.RegisterAllEntries(reg);
    } // end of RegisterAllLogEntries()

    //
    public virtual Log CheckForDuplicates(Log errLog)
    {
      // Check for duplicate of ourselves
      //-------------------------
      return MetricHelpers.CheckForDuplicates(
					      errLog, this,
					      (int)ERRS.DUPLICATE_CONS,
					      LOGENTMGR);
    } // end of CheckForDuplicates()

    /// <summary>
    /// This only reports. Each individual diesel, propane or natural gas fuel cost metric on the
    /// same microgrid adds one double-count warning, and no metric is removed or changed.
    /// </summary>
    public virtual Log CheckForDoubleCounting(Log errLog)
    {
      // Catch nulls
      //-------------------------
      Common.Logging.UtilFuncs.ValidateLog(ref errLog);

      // First, check to see if an individual fuel cost constraint is being used with
      // the TotalFuelCostConstraint.  That would result in double counting the cost of
      // that fuel type.
      //-------------------------

      // Go through all constraints in the model
      //-------------------------
      IEntity constraintToCheck = null;
      // Every constraint of the owning microgrid is scanned, so two individual fuel metrics
      // produce two separate warnings.
      foreach (ModelConstraint constraint in this.Microgrid.Constraints)
      {
        // Reset on every pass, so a match from an earlier constraint is not reported again for a
        // later constraint that is not a fuel cost metric.
        constraintToCheck = null;
        DieselFuelCostConstraint dieselConstraint = constraint as DieselFuelCostConstraint;
        PropaneFuelCostConstraint propaneConstraint = constraint as PropaneFuelCostConstraint;
        NaturalGasFuelCostConstraint     natGasConstraint  = constraint as NaturalGasFuelCostConstraint;
        if (!ReferenceEquals(dieselConstraint, null))
        {
          constraintToCheck = dieselConstraint;
        }
        else if(!ReferenceEquals(propaneConstraint, null))
        {
          constraintToCheck = propaneConstraint;
        }
        else if(!ReferenceEquals(natGasConstraint, null))
        {
          constraintToCheck = natGasConstraint;
        }

        // Were we given a duplicate constraint?
        //-------------------------
        if (!ReferenceEquals(constraintToCheck, null))
        {
          // The arguments fill {0}, {1} and {2} of the double-count message in the same order as
          // the source descriptions set up in the static constructor.
          Object[] args = new Object[] { Common.Util.UtilFuncs.FirstCharUpper(this.GetTypeAndIDString()),
                                         Common.Util.UtilFuncs.FirstCharUpper(this.Microgrid.GetTypeAndIDString()),
                                         constraintToCheck.GetTypeAndIDString() };


          LOGENTMGR.AddEntryIf((int)ERRS.DOUBLE_COUNT_COST, errLog, this,
                               Driver.LogEntryRegistry, args);
        }
      }

      // Let 'this' survive the garbage collector
      //-------------------------
      GC.KeepAlive(this);

      // Return resulting log
      //-------------------------
      return errLog;
    } // end of CheckForDoubleCounting()

    //
    public override Log CheckImprovementType(Log errLog)
    {
      // Just check the improvement type of us
      //-------------------------
      return this.CheckImprovementTypeIn<TotalFuelCostConstraint>(
					      errLog,
					      (int)ERRS.BAD_IMP_TYPE,
					      LOGENTMGR, ImprovementType.MINIMIZE);
    } // end of CheckImprovementType()

    //
    public override Log VerifyUsability(Log errLog)
    {
      // Check the local stuff
      //-------------------------
      Log resLog = base.VerifyUsability(errLog);

      // Check for double counting first
      //-------------------------
      CheckForDoubleCounting(resLog);

      // Check for duplicates of us also
      //-------------------------
      return CheckForDuplicates(resLog);
    } // end of VerifyUsability()

    //
    public override Response Evaluate(
                                               SOSUpgradeConfiguration upgConfig,
                                               bool installResp)
    {
      // Obtain site realization data
      //-------------------------
      SiteUpgradeConfiguration siteUpg = Module1.AsSiteUpgradeConfiguration(upgConfig);
      SiteRealization siteResl = siteUpg.RealizedSite;
      PowerUtilityStatistics powerStats = siteResl.PowerUtilityStatistics;

      // Obtain stuff we need to compute this quantity
      //-------------------------
      Microgrid mgrid = this.Microgrid;
      // Fuel use is read from this metric's own microgrid. Delivery counts and outage hours come
      // from site-level statistics.
      MicrogridRealization mgResl = siteResl[mgrid];
      GridStatistics gridStats = mgResl.GridStatistics;

      // Compute total propane deliveries
      //-------------------------
      double propTotalDel = siteResl.SiteStatistics.PropaneRefuelerStats.PerOutageDeliveries.Sum;

      // Compute propane delivery charges: no of deliveries x charge per delivery
      //-------------------------
      double propDelCharge = siteResl.Site.PropaneDeliveryCharge * propTotalDel;

      // Compute total prop use
      //-------------------------
      double propUsed = gridStats.PropaneUse.Sum;

      // Compute propane fuel cost: total prop used (in gallons) x cost per gallon
      //-------------------------
      double propFuelCost = siteResl.Site.PropaneFuelCost * propUsed;

      // Compute total diesel deliveries
      //-------------------------
      double dslTotalDel = siteResl.SiteStatistics.DieselRefuelerStats.PerOutageDeliveries.Sum;

      // Compute diesel delivery charges: no of deliveries x charge per delivery
      //-------------------------
      double dslDelCharge = siteResl.Site.DieselDeliveryCharge * dslTotalDel;

      // Compute total diesel use
      //-------------------------
      double dslUsed = gridStats.DieselUse.Sum;

      // compute diesel fuel cost: total diesel used (in gallon) x cost per gallon
      //-------------------------
      double dslFuelCost = siteResl.Site.DieselFuelCost * dslUsed;
	  
	  // compute natural gas used
      //-------------------------	  
	  double natGasUsed = gridStats.NaturalGasUse.Sum;
	  
	  // compute natural gas fuel cost: total natural gas used (in standard cubic feet/1000000 BTU) x cost per 1000 cubic ft
	  double natGasCost = siteResl.Site.NaturalGasCost * natGasUsed;

      // Compute total cost of fuel in the outages
      //-------------------------
	  double totFuelCost = natGasCost + propDelCharge + propFuelCost + dslDelCharge + dslFuelCost;

      // Compute total duration of outages
      //-------------------------
      double totOutDur = powerStats.OutageDuration.Sum;

      // Compute average cost per outage hour
      //-------------------------
      double meanFuelCostPerOutageHour;
      // With no outage hours the metric is reported as 0. A double division would give NaN for 0/0
      // or infinity otherwise.
      if (totOutDur == 0.0)
      {
        meanFuelCostPerOutageHour = 0.0;
      }
      else
      {
        // Example: propane with 3 deliveries at $50 plus 200 gal at $2 is $550. Diesel with 2
        // deliveries at $75 plus 100 gal at $3 is $450. Natural gas at 10 units × $5 is $50. The
        // $1,050 total over 21 outage hours gives $50 per hour.
        meanFuelCostPerOutageHour = totFuelCost / totOutDur;
      }

      // Allow 'this' to survive the GC
      //-------------------------
      GC.KeepAlive(this);

      // Install response as appropriate and return it
      //-------------------------
      return Module1
             .CreateAndInstallResponse(upgConfig, meanFuelCostPerOutageHour, this,
                                       installResp);
    } // end of Evaluate()

    //
    public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
    {
      // Let our base class do the job
      //-------------------------
      Log resLog = base.Deserialize(typeTag, from, forAppVersion, errLog);

      // Set our default units
      //-------------------------
      this.Units = "$/Hour of Outage";

      // Return resulting log
      //-------------------------
      return resLog;
    } // end of Deserialize()
		
		//
	public override bool Equals(IEntity other, GUIDMapManager idMap)
	{
		bool isEqual = false;

		// Check reference equality
		//-------------------------
		if (ReferenceEquals(other, this))
		{
		  return true;
		}

		// Check our base class state
		//-------------------------
		if (!base.Equals(other, idMap))
		{
		  return false;
		}

		// Make sure other is the same type
		//-------------------------
		TotalFuelCostConstraint otherT = other as TotalFuelCostConstraint;
		// This class adds no state of its own. Once the base state matches, being a
		// TotalFuelCostConstraint, or a subclass of it, is all that remains to check.
		if (!ReferenceEquals(otherT, null))
		{
		  isEqual = true;
		}

		// Everything checked out - states are equal
		//-------------------------
		GC.KeepAlive(this);
		return isEqual;
	} // end of Equals()

	//
	public override bool Equals(object other)
	{
		// Shortcut ID test and cast
		//-------------------------
		if (ReferenceEquals(other, this))
		{
		  return true;
		}
		// The casts below make == bind to the operator for MicrogridCostConstraint, because C#
		// picks operator overloads from the static types of the operands.
		TotalFuelCostConstraint otherT = other as TotalFuelCostConstraint;

		// Do comparison
		//-------------------------
		return (!ReferenceEquals(otherT, null) &&
						(ReferenceEquals(this, otherT) ||
						 ((MicrogridCostConstraint)this == (MicrogridCostConstraint)otherT)));
	} // end of Equals()

		//
	public override bool NonGUIDEquals(Common.Identified.IUniquelyIdentified other)
	{
		bool isEqual = false;

		// Check reference equality
		//-------------------------
		if (ReferenceEquals(other, this))
		{
		  return true;
		}

		// Check our base class state
		//-------------------------
		if (!base.NonGUIDEquals(other))
		{
		  return false;
		}

		// Make sure other is the same type
		//-------------------------
		TotalFuelCostConstraint otherT = other as TotalFuelCostConstraint;
		// This mirrors Equals(IEntity, GUIDMapManager), with base.NonGUIDEquals as the base check
		// instead.
		if (!ReferenceEquals(otherT, null))
		{
		  isEqual = true;
		}

		// Everything checked out - states are equal
		//-------------------------
		GC.KeepAlive(this);
		return isEqual;
	} // end of Equals()
  } // end of class TotalFuelCostConstraint
}
