using System; // Needed for exceptions like Exception and RuntimeException
using System.Collections.Generic;
using System.Linq; // Needed for the Linq extensions to IEnumerable.
using System.Text; // Needed for the stringbuilder
using System.Threading.Tasks; // Needed for Parallel.For()

using Common.Collections;
using Common.Entities;
using Common.Logging;
using Common.Math;
using Common.Numerics;
using Common.Serialization;
using Common.Units.Managed;
using Common.Util;

using DRANONO;
using DRANONO;

//***************************************************************
// WaterNetworkOperationalCostConstraint
//
// For the operation and maintenance cost of a water network.
//
// Created: 09/22/2011
//***************************************************************

namespace MDT.PRM
{
  //*************************************************************
  // WaterNetworkOperationalCostConstraint class
  //*************************************************************

  [TypeName("water network operational cost metric")]
  [System.ComponentModel.DisplayName("Water Network Operational Cost")]
  public class WaterNetworkOperationalCostConstraint : WaterNetworkCostConstraint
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
      /// key used when an entry is raised.
      /// </summary>
      DUPLICATE_CONS, BAD_IMP_TYPE
    }

    //-----------------------------------------------------------
    // Static methods and variables
    //-----------------------------------------------------------

    // static constructor
    //------------------------
    static WaterNetworkOperationalCostConstraint()
    {
      // Set up the log entry manager
      //-----------------------
      LOGENTMGR =
          new LogEntryManager<int>(typeof(WaterNetworkOperationalCostConstraint), false);

      // Sources for log entries
      //------------------------

      {
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The type and name of the duplicate of this metric." };
        // Logged as an error. Each source description pairs by position with {0}, {1} and {2} in
        // the template.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, 
                                    "{0} of {1} duplicates {2}.",
                                    "The heating fuel deferred metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, proto);
      }
      {
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The specified, unusual improvement type for this metric." };
        // Only a warning. The direction this metric is checked against is the MINIMIZE passed in
        // CheckImprovementType.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                                    "{0} of {1} has the unusual improvement type of {2}.",
                                    "The heating fuel deferred metric is expected to be a minimization or seek value metric.  A desire to minimize deferred heating fuel is unusual.  If this is the intent, then this warning can be safely ignored.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, proto);
      }
    } // end of static constructor

    //-----------------------------------------------------------
    // Constructors
    //-----------------------------------------------------------

    //
    public WaterNetworkOperationalCostConstraint(
                                WaterNetworkOperationalCostConstraint copy,
                                WaterNetwork forMG, bool copyUID)
        : base(copy, forMG, copyUID)
    {
    } // end of copy constructor

    //
    public WaterNetworkOperationalCostConstraint(WaterNetworkOperationalCostConstraint copy, bool copyUID)
        : base(copy, copyUID)
    {
    } // end of copy copy constructor

    //
    public WaterNetworkOperationalCostConstraint(WaterNetworkConstraint.Prototype forProto,
                                        WaterNetwork forMG)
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
    public WaterNetworkOperationalCostConstraint(WaterNetwork forMG, string name)
        : base(forMG, name, "Dollars/Year")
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
    public WaterNetworkOperationalCostConstraint(WaterNetwork forMG)
        : this(forMG, "Operational Cost")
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
        return Common.Util.UtilFuncs.GetTypeName<WaterNetworkOperationalCostConstraint>(this, "Name");
      } // end of get
    } // end of TypeName

    //
    public override String PreferredFormat
    {
      get
      {
        // Grouped thousands with at most two decimals and no currency symbol, so 12345.678
        // displays as 12,345.68.
        return "#,##0.##";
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
    public override IWaterEntity Clone(WaterNetwork forMG, bool copyUID)
    {
      // Call our copy constructor
      //-------------------------
      return new WaterNetworkOperationalCostConstraint(this, forMG, copyUID);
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

    // NB: We know this isn't generic, but we're doing this just to save
    //     some time in interpretting... we know it doesn't have non-temp
    //     non "this" state, so it's okay not to be thread-safe.
    //
    private unsafe static void AppendAllOpCosts(WaterNetworkRealization mgr, double* opCost)
    {
    } // end of AppendAllOpCosts()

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

    //
    public override Log CheckImprovementType(Log errLog)
    {
      // Just check the improvement type of us
      //-------------------------
      return this.CheckImprovementTypeIn<WaterNetworkOperationalCostConstraint>(
					      errLog,
					      (int)ERRS.BAD_IMP_TYPE,
					      LOGENTMGR, ImprovementType.MINIMIZE);
    } // end of CheckImprovementType()
		
    //
    public override Log VerifyUsability(Log errLog)
    {
      // The base checks run first. The duplicate check then appends to the log the base returned.
      return this.CheckForDuplicates(base.VerifyUsability(errLog));
    } // end of VerifyUsability()

    //
    public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
    {
      // Obtain site realization data
      //-------------------------
      PowerUtilityStatistics pwrUtilStats =
                  Module1.AsSiteUpgradeConfiguration(upgConfig)
                           .RealizedSite.PowerUtilityStatistics;

      // Compute scalar value of the response
      //-------------------------
			double totOpCost = 0;
      // Dividing the summed operating and non-operating hours by 8760, the hours in a 365-day
      // year, turns them into years. The result is cost per year: 17,520 hours is 2 years, so
      // $10,000 becomes $5,000 per year.
      double meanOpCostToOutageDur = totOpCost
                                   / ((pwrUtilStats.OperatingDuration.Sum 
                                       + pwrUtilStats.NonOperatingDuration.Sum)
                                      / 8760.0);

      // Allow 'this' to survive the GC
      //-------------------------
      GC.KeepAlive(this);

      // Install response as appropriate and return it
      //-------------------------
      return Module1
             .CreateAndInstallResponse(upgConfig, meanOpCostToOutageDur, this,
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
      this.Units = "Dollars/Year";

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
		WaterNetworkOperationalCostConstraint otherT = other as WaterNetworkOperationalCostConstraint;
		// No state is added beyond the base class, so after the base comparison passes, only the
		// type test remains. A subclass instance also passes the as-cast.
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
		// The casts below make == bind to the operator for WaterNetworkCostConstraint, since C#
		// chooses operator overloads by the static operand types.
		WaterNetworkOperationalCostConstraint otherT = other as WaterNetworkOperationalCostConstraint;

		// Do comparison
		//-------------------------
		return (!ReferenceEquals(otherT, null) &&
						(ReferenceEquals(this, otherT) ||
						 ((WaterNetworkCostConstraint)this == (WaterNetworkCostConstraint)otherT)));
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
		WaterNetworkOperationalCostConstraint otherT = other as WaterNetworkOperationalCostConstraint;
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
  } // end of class WaterNetworkOperationalCostConstraint
}
