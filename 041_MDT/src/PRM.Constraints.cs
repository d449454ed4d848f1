/*
 * Static helpers for four microgrid constraint types, each taking the constraint as sender. Clone
 * helpers rebuild a constraint inside another model. Duplicate reporters scan the owning
 * microgrid's constraint list for other constraints of the same type. Improvement-type reporters
 * flag a constraint whose ImprovementType equals a disallowed value. The reporters thread one Log
 * through: they take errLog, add entries via LOGENTMGR under the caller's errTag with
 * Driver.LogEntryRegistry, and return the log so calls can be chained. Clone helpers throw
 * ApplicationError instead of logging when the target model is null or not a Microgrid.
 */
using System;

using Common.Logging;
using Common.Exceptions;

using DRANONO;
using MDT;
using MDT.PRM;

internal partial class Module1
{
    // CheckRepetition
    internal static Log ReportDuplicateNaturalGasEfficiencyConstraints(Log errLog, NaturalGasEfficiencyConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR )
    {
        // Passed by ref so the helper may replace errLog before any entry is added; the value
        // returned at the end is this log, which need not be the reference the caller passed in.
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        // Every other constraint of the same type in the sender's microgrid yields its own entry,
        // so with three such constraints a check on one sender reports two entries; a sender that
        // is alone in the list adds nothing.
        foreach( object o in sender.Microgrid.Constraints )
        {
            // Identity comparison skips the sender itself only; a distinct object with equal
            // contents is still reported.
            if( Object.ReferenceEquals(o,sender))
                continue;
            // The as-cast matches this type and any type derived from it, and turns null elements
            // and other constraint kinds into null, which the next check skips.
            NaturalGasEfficiencyConstraint otherConstraint = o as NaturalGasEfficiencyConstraint;
            if(Object.ReferenceEquals(otherConstraint,null))
                continue;
            
            // Message arguments are the sender, its microgrid and the other constraint, each
            // described by type and ID with its first character upper-cased.
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(otherConstraint.GetTypeAndIDString())
            );
        }
        return errLog;
    }
    
    // CheckImprovementType : Log
    internal static Log ReportBadNaturalGasEfficiencyImprovementType(Log errLog, NaturalGasEfficiencyConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR )
    {
        // TestImprovementType runs first and its returned log replaces errLog, so its entries
        // precede the one added below and that returned log is what the caller gets back.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        // Plain enum equality: only the single value badImpType is flagged here, and any other
        // improvement type adds nothing in this step.
        if( sender.ImprovementType == badImpType )
        {
            // The third argument is the improvement type's display value looked up with the key
            // "Name", rather than the ID of another entity as in the duplicate check.
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.GetEnumDisplayValue(sender.ImprovementType,"Name")
            );
        }
        return errLog;
    }

    // Clone : IModelEntity
    internal static IModelEntity CloneNaturalGasFuelConstraint(NaturalGasFuelConstraint toClone, Model forModel, bool copyUID )
    {
        // A null target model is an error rather than a request to clone into the source's own
        // model; the message names the constraint being cloned.
        if(Object.ReferenceEquals(forModel,null))
        {
            throw new ApplicationError( 
                "Attempt to clone " + toClone.GetTypeAndIDString()
                + " for a null model."
            );
        }
        
        // The clone must belong to a Microgrid, so any other Model subtype is rejected with a
        // message naming both the constraint and the model received.
        Microgrid newMicrogrid = forModel as Microgrid;
        if(Object.ReferenceEquals(newMicrogrid,null))
        {
            throw new ApplicationError( 
                "Attempt to clone " + toClone.GetTypeAndIDString()
                + " without providing a Microgrid model.  Received a "
                + forModel.GetTypeAndIDString()
                
            );
        }
        
        // copyUID is forwarded unchanged to the copy constructor together with the validated
        // microgrid, which becomes the clone's owner.
        return new NaturalGasFuelConstraint(toClone,newMicrogrid,copyUID);
    }
    
    // CheckRepetition
    internal static Log ReportDuplicateNaturalGasFuelConstraints(Log errLog, NaturalGasFuelConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR )
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        // Same scan as the efficiency version, but only NaturalGasFuelConstraint instances (or
        // derived ones) count as duplicates.
        foreach( object o in sender.Microgrid.Constraints )
        {
            if( Object.ReferenceEquals(o,sender))
                continue;
            NaturalGasFuelConstraint otherConstraint = o as NaturalGasFuelConstraint;
            if(Object.ReferenceEquals(otherConstraint,null))
                continue;
            
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(otherConstraint.GetTypeAndIDString())
            );
        }
        return errLog;
    }
    
    // CheckImprovementType : Log
    internal static Log ReportBadNaturalGasFuelImprovementType(Log errLog, NaturalGasFuelConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR )
    {
        // Same order as the efficiency check: TestImprovementType's log is kept, then the
        // badImpType comparison may add to it.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        if( sender.ImprovementType == badImpType )
        {
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.GetEnumDisplayValue(sender.ImprovementType,"Name")
            );
        }
        return errLog;
    }

    // Clone : IModelEntity
    internal static IModelEntity CloneNaturalGasUtilizationConstraint(NaturalGasUtilizationConstraint toClone, Model forModel, bool copyUID )
    {
        // Same two guards as the fuel clone helper, in the same order: null first, then the
        // Microgrid cast.
        if(Object.ReferenceEquals(forModel,null))
        {
            throw new ApplicationError( 
                "Attempt to clone " + toClone.GetTypeAndIDString()
                + " for a null model."
            );
        }
        
        Microgrid newMicrogrid = forModel as Microgrid;
        if(Object.ReferenceEquals(newMicrogrid,null))
        {
            throw new ApplicationError( 
                "Attempt to clone " + toClone.GetTypeAndIDString()
                + " without providing a Microgrid model.  Received a "
                + forModel.GetTypeAndIDString()
                
            );
        }
        
        return new NaturalGasUtilizationConstraint(toClone,newMicrogrid,copyUID);
    }
    
    // CheckRepetition
    internal static Log ReportDuplicateNaturalGasUtilizationConstraints(Log errLog, NaturalGasUtilizationConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR )
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        // Each other NaturalGasUtilizationConstraint in this microgrid produces one entry naming
        // it.
        foreach( object o in sender.Microgrid.Constraints )
        {
            if( Object.ReferenceEquals(o,sender))
                continue;
            NaturalGasUtilizationConstraint otherConstraint = o as NaturalGasUtilizationConstraint;
            if(Object.ReferenceEquals(otherConstraint,null))
                continue;
            
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(otherConstraint.GetTypeAndIDString())
            );
        }
        return errLog;
    }
    
    // CheckImprovementType : Log
    internal static Log ReportBadNaturalGasUtilizationImprovementType(Log errLog, NaturalGasUtilizationConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR )
    {
        // TestImprovementType's returned log replaces errLog before the comparison with
        // badImpType.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        if( sender.ImprovementType == badImpType )
        {
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.GetEnumDisplayValue(sender.ImprovementType,"Name")
            );
        }
        return errLog;
    }

    // Clone : IModelEntity
    internal static IModelEntity CloneOperationalCostConstraint(OperationalCostConstraint toClone, Model forModel, bool copyUID )
    {
        // Same guards as the other clone helpers; reaching the constructor requires a non-null
        // Microgrid.
        if(Object.ReferenceEquals(forModel,null))
        {
            throw new ApplicationError( 
                "Attempt to clone " + toClone.GetTypeAndIDString()
                + " for a null model."
            );
        }
        
        Microgrid newMicrogrid = forModel as Microgrid;
        if(Object.ReferenceEquals(newMicrogrid,null))
        {
            throw new ApplicationError( 
                "Attempt to clone " + toClone.GetTypeAndIDString()
                + " without providing a Microgrid model.  Received a "
                + forModel.GetTypeAndIDString()
                
            );
        }
        
        // The new OperationalCostConstraint is built from the source with the validated microgrid
        // and the caller's copyUID flag.
        return new OperationalCostConstraint(toClone,newMicrogrid,copyUID);
    }
    
    // CheckRepetition
    internal static Log ReportDuplicateOperationalCostConstraints(Log errLog, OperationalCostConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR )
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        // Only OperationalCostConstraint instances other than the sender produce entries.
        foreach( object o in sender.Microgrid.Constraints )
        {
            if( Object.ReferenceEquals(o,sender))
                continue;
            OperationalCostConstraint otherConstraint = o as OperationalCostConstraint;
            if(Object.ReferenceEquals(otherConstraint,null))
                continue;
            
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(otherConstraint.GetTypeAndIDString())
            );
        }
        return errLog;
    }
    
    // CheckImprovementType : Log
    internal static Log ReportBadOperationalCostImprovementType(Log errLog, OperationalCostConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR )
    {
        // As in the other improvement-type checks, TestImprovementType's log is kept and then
        // possibly extended below.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        if( sender.ImprovementType == badImpType )
        {
            LOGENTMGR.AddEntryIf<string>( errTag, errLog, sender, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                Common.Util.UtilFuncs.GetEnumDisplayValue(sender.ImprovementType,"Name")
            );
        }
        // Returns the log from TestImprovementType, with the extra entry when the type matched
        // badImpType.
        return errLog;
    }
}
