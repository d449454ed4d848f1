using System; // Needed for exceptions like Exception and RuntimeException
using System.Collections.Generic;
using System.Linq; // Needed for the Linq extensions to IEnumerable.
using System.Text; // Needed for the stringbuilder
using System.Threading.Tasks; // Needed for Parallel.For()

using Common.Collections;
using Common.Entities;
using Common.Identified;
using Common.Logging;
using Common.Math;
using Common.Numerics;
using Common.Serialization;
using Common.Units.Managed;
using Common.Util;

using DRANONO;
using DRANONO;

//***************************************************************
// WaterAvailabilityConstraint
//
// For metrics of water availability.
//
// Created: 04/07/2011
//***************************************************************

namespace MDT.PRM
{
  //*************************************************************
  // WaterAvailabilityConstraint class
  //*************************************************************

  [System.ComponentModel.DisplayName("Water Availability")]
  [TypeName("water availability metric")]
  public class WaterAvailabilityConstraint : WaterNetworkDemandConstraint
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
      /// key used when an entry is raised, so both sides must use the same member.
      /// </summary>
      DUPLICATE_CONS, BAD_IMP_TYPE
    }
    // static constructor
    //------------------------
    static WaterAvailabilityConstraint()
    {
      // Set up the log entry manager
      //-----------------------
      LOGENTMGR =
          new LogEntryManager<int>(typeof(WaterAvailabilityConstraint), false);

      // Sources for log entries
      //------------------------

      {
        // These source descriptions pair by position with the {0}, {1} and {2} placeholders in the
        // message below.
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The type and name of the duplicate of this metric." };
        // Logged as an error. The message frames a duplicate as a second water availability metric
        // aimed at the same load tier.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, 
                                    "{0} of {1} targets the same load tier as {2}.",
                                    "The water availability for a particular load tier can only be measured by 1 metric.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, proto);
      }
      {
        String[] sources = new String[] {   "The type and name of this metric.",
                                            "The type and name of the owner of this metric.",
                                            "The specified, unusual improvement type for this metric." };
        // Only a warning: minimizing availability is accepted, just flagged. The expected
        // direction is the MAXIMIZE passed in CheckImprovementType.
        LogEntryPrototype proto =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                                    "{0} of {1} has the unusual improvement type of {2}.",
                                    "The water availability metric is expected to be a maximization or seek value metric.  A desire to minimize water availability is unusual.  If this is the intent, then this warning can be safely ignored.",
                                    sources);
        LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, proto);
      }
    } // end of static constructor

    //-----------------------------------------------------------
    // Constructors
    //-----------------------------------------------------------

    //
    public WaterAvailabilityConstraint(WaterAvailabilityConstraint copy, WaterNetwork forWN, bool copyUID)
        : base(copy, forWN, copyUID)
    {
    } // end of copy constructor

    //
    public WaterAvailabilityConstraint(WaterAvailabilityConstraint copy, bool copyUID)
        : base(copy, copyUID)
    {
    } // end of copy copy constructor

    //
    public WaterAvailabilityConstraint(WaterNetworkConstraint.Prototype forProto, WaterNetwork forWN)
        : base(forProto, forWN)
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
      // one scalar rather than one value per period.
      this.UseSingleValueResponse = true;
    } // end of prototype constructor

    //
    public WaterAvailabilityConstraint(WaterNetwork forWN, string name)
        : base(forWN, name, "%")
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
    public WaterAvailabilityConstraint(WaterNetwork forWN)
        : this(forWN, "Water Availability")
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
        return Common.Util.UtilFuncs.GetTypeName<WaterAvailabilityConstraint>(this, "Name");
      } // end of get
    } // end of TypeName

    //
    public override String PreferredFormat
    {
      get
      {
        // The backslash escapes the percent sign, so it prints literally and the value is not
        // multiplied by 100 as an unescaped % would do. For example, 97.5 displays as 97.5%, with
        // up to six decimals kept.
        return "0.######\\%";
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
    public override IWaterEntity Clone(WaterNetwork forWN, bool copyUID)
    {
      // Call our copy constructor
      //-------------------------
      return new WaterAvailabilityConstraint(this, forWN, copyUID);
    } // end of Clone()

    //
    public virtual void ConvertAllUnits(Common.Units.Managed.System fromSys, Common.Units.Managed.System toSys,
                                        Log errLog)
    {
    } // end of ConvertAllUnits()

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
      WaterNetworkDemandConstraint.RegisterAllLogEntries(reg);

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
      return this.CheckImprovementTypeIn<WaterAvailabilityConstraint>(
					      errLog,
					      (int)ERRS.BAD_IMP_TYPE,
					      LOGENTMGR, ImprovementType.MAXIMIZE);
    } // end of CheckImprovementType()

    //
    public override Log VerifyUsability(Log errLog)
    {
      // The base checks run first. The duplicate check then appends to the log the base returned,
      // so its entries follow the base ones.
      return this.CheckForDuplicates(base.VerifyUsability(errLog));
    } // end of VerifyUsability()

    //
    public override Response Evaluate(SOSUpgradeConfiguration upgConfig,
                                      bool installResp)
    {

      // Obtain site realization data
      //-------------------------
      SiteUpgradeConfiguration siteUpg = Module1.AsSiteUpgradeConfiguration(upgConfig);

      double meanWaterAvailability = 0.0;

      // Allow 'this' to survive the GC
      //-------------------------
      GC.KeepAlive(this);

      // Install response as appropriate and return it
      //-------------------------
      return Module1.CreateAndInstallResponse(
                               upgConfig, meanWaterAvailability, this, installResp);
    } // end of Evaluate()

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
      WaterAvailabilityConstraint otherT = other as WaterAvailabilityConstraint;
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
      // The casts below make == bind to the operator for WaterNetworkDemandConstraint, since C#
      // chooses operator overloads by the static operand types.
      WaterAvailabilityConstraint otherT = other as WaterAvailabilityConstraint;

      // Do comparison
      //-------------------------
      return (!ReferenceEquals(otherT, null) && (ReferenceEquals(this, otherT) || ((WaterNetworkDemandConstraint)this == (WaterNetworkDemandConstraint)otherT)));
    } // end of Equals()

    //
    public override bool NonGUIDEquals(IUniquelyIdentified other)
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
      WaterAvailabilityConstraint otherT = other as WaterAvailabilityConstraint;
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
    } // end of NonGUIDEquals()

  } // end of class WaterAvailabilityConstraint
}
