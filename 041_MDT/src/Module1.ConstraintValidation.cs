/*
 * Shared helpers that the constraint classes call for cloning and validation. Clone helpers accept
 * only a Microgrid model and build the copy through the class's copy constructor. Duplicate
 * helpers scan the sender's microgrid constraints and make one AddEntryIf call per matching other
 * constraint; for the load-tier metrics a match also needs the same load tier and phase.
 * Improvement helpers run the sender's TestImprovementType first, then make one call if the
 * sender's improvement type equals the flagged one. Each logging helper writes through the
 * caller's LOGENTMGR under the caller's errTag, so one helper can report under a class error code
 * or a PRM tag.
 */
using Common.Exceptions;
using Common.Logging;
using MDT;
using MDT.PRM;
using DRANONO;
using UtilFuncs = Common.Util.UtilFuncs;

internal static partial class Module1
{
    /// <summary>
    /// Shared check for a DieselFuelConstraint whose improvement type is the one passed as
    /// badImpType. The general improvement-type test (TestImprovementType) runs first and its log is carried forward,
    /// so both sets of entries land in the same log.
    /// </summary>
    internal static Log ValidateDieselFuelImprovement(Log errLog, DieselFuelConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        // Reassigning errLog keeps whatever log TestImprovementType hands back, so later entries
        // are added to that instance and not to the one passed in.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        // This is an exact match only. DieselFuelConstraint passes MAXIMIZE from
        // CheckImprovementType and Standard from its evaluation check, so a MINIMIZE metric never
        // gets this entry.
        if (sender.ImprovementType == badImpType)
        {
            // Three values in placeholder order: the capitalized type-and-ID of the sender, then
            // of its microgrid, then the improvement type's display value for "Name".
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            // The registry comes from Driver and the tag from the caller, so the same check can
            // log under ERRS.BAD_IMP_TYPE or under PRMLogTag.BIT.
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        // Returns the log that TestImprovementType handed back, which may hold entries from both
        // checks.
        return errLog;
    }

    /// <summary>
    /// Clones for a Model rather than a Microgrid parameter; the model must itself be a Microgrid.
    /// </summary>
    internal static IModelEntity CloneDieselUtilizationConstraint(DieselUtilizationConstraint toClone, Model forModel, bool copyUID)
    {
        // A null model throws before the cast, so the message can name only the constraint.
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        // The `as` cast yields null for any model that is not a Microgrid, and the next check
        // turns that into an exception naming both entities.
        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        // The copy constructor builds the copy for this microgrid, with copyUID passed through
        // unchanged.
        return new DieselUtilizationConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Reports each other DieselUtilizationConstraint on the sender's microgrid. Type alone
    /// decides; no settings are compared.
    /// </summary>
    internal static Log ValidateDieselUtilizationDuplicates(Log errLog, DieselUtilizationConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        // Passed by ref, so the entries below go to the log this call leaves in errLog.
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        // More than one DieselUtilizationConstraint defined on this microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            // Reference equality skips the sender itself, even if another instance would compare
            // equal.
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            // A null entry in Constraints also becomes null here, so the next check skips it.
            DieselUtilizationConstraint other = constraint as DieselUtilizationConstraint;
            if (other is null)
            {
                continue;
            }

            // Placeholders in order are the sender, the sender's microgrid and the duplicate, each
            // given as a type-and-ID string with its first letter capitalized.
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

            // There is one call per duplicate. With three such constraints on the microgrid, each
            // sender makes two calls, one naming each of the others.
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Same flow as the diesel fuel check. DieselUtilizationConstraint passes MINIMIZE from
    /// CheckImprovementType and Standard from its evaluation check.
    /// </summary>
    internal static Log ValidateDieselUtilizationImprovement(Log errLog, DieselUtilizationConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        // There is no ValidateLog call here; the log used afterwards is whatever
        // TestImprovementType returns.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        if (sender.ImprovementType == badImpType)
        {
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Same guards as the other clone helpers: a null model and a non-Microgrid model both throw
    /// ApplicationError.
    /// </summary>
    internal static IModelEntity CloneEnergyAvailabilityConstraint(EnergyAvailabilityConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        return new EnergyAvailabilityConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// A duplicate here means the same load tier object and the same phase on the sender's
    /// microgrid, not merely the same type.
    /// </summary>
    internal static Log ValidateEnergyAvailabilityLoadTier(Log errLog, EnergyAvailabilityConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        // A sender without a load tier is never compared, so it gets no duplicate entries, however
        // many constraints without a tier exist.
        if (sender.LoadTier is null)
        {
            return errLog;
        }

        // More than one constraint referencing the same load tier and phase on the same microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            // Instances of derived types also pass this cast and are compared.
            EnergyAvailabilityConstraint other = constraint as EnergyAvailabilityConstraint;
            if (other is null)
            {
                continue;
            }

            // Another constraint without a tier never counts as a match.
            if (other.LoadTier is null)
            {
                continue;
            }

            // The tier is compared by reference. For example, two constraints on the same tier,
            // one OVERALL and one STARTUP, give no entry; if both are OVERALL, each one reports
            // the other.
            if (object.ReferenceEquals(other.LoadTier, sender.LoadTier) && other.Phase == sender.Phase)
            {
                object[] entryParams = {
                    UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                    UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                    UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

                // One call per match, under the errTag the caller passed.
                LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
            }
        }

        return errLog;
    }

    /// <summary>
    /// EnergyAvailabilityConstraint passes MINIMIZE from CheckImprovementType, so a minimizing
    /// availability metric gets this entry after TestImprovementType's own results.
    /// </summary>
    internal static Log ValidateEnergyAvailabilityImprovement(Log errLog, EnergyAvailabilityConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        if (sender.ImprovementType == badImpType)
        {
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Clone helper for FossilOffTimePercentageConstraint; it throws for a null or non-Microgrid
    /// model.
    /// </summary>
    internal static IModelEntity CloneFossilOffTimePercentageConstraint(FossilOffTimePercentageConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        return new FossilOffTimePercentageConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// A type-only duplicate scan: every other FossilOffTimePercentageConstraint on the microgrid
    /// is reported, whatever its settings.
    /// </summary>
    internal static Log ValidateFossilOffTimeDuplicates(Log errLog, FossilOffTimePercentageConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        // More than one FossilOffTimePercentageConstraint defined on this microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            // Null entries and other constraint types both fall out at this cast.
            FossilOffTimePercentageConstraint other = constraint as FossilOffTimePercentageConstraint;
            if (other is null)
            {
                continue;
            }

            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// FossilOffTimePercentageConstraint flags MINIMIZE through CheckImprovementType and Standard
    /// through its evaluation check.
    /// </summary>
    internal static Log ValidateFossilOffTimeImprovement(Log errLog, FossilOffTimePercentageConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        if (sender.ImprovementType == badImpType)
        {
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Clone helper for FreqOfLNSConstraint, with the same null and Microgrid guards.
    /// </summary>
    internal static IModelEntity CloneFreqOfLNSConstraint(FreqOfLNSConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        return new FreqOfLNSConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Applies the same tier-and-phase rule as the energy availability scan, among
    /// FreqOfLNSConstraint instances.
    /// </summary>
    internal static Log ValidateFreqOfLNSLoadTier(Log errLog, FreqOfLNSConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        // The early return leaves a sender with no tier unchecked, and its calculation check then
        // also skips base validation.
        if (sender.LoadTier is null)
        {
            return errLog;
        }

        // More than one constraint referencing the same load tier and phase on the same microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            FreqOfLNSConstraint other = constraint as FreqOfLNSConstraint;
            if (other is null)
            {
                continue;
            }

            // Others with no tier are skipped, so they never count as matches.
            if (other.LoadTier is null)
            {
                continue;
            }

            // For example, two constraints on one tier that are both POST_STARTUP give an entry;
            // one OVERALL and one POST_STARTUP give none.
            if (object.ReferenceEquals(other.LoadTier, sender.LoadTier) && other.Phase == sender.Phase)
            {
                object[] entryParams = {
                    UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                    UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                    UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

                LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
            }
        }

        return errLog;
    }

    /// <summary>
    /// FreqOfLNSConstraint flags MAXIMIZE through CheckImprovementType, so only a maximizing
    /// frequency metric gets the extra entry.
    /// </summary>
    internal static Log ValidateFreqOfLNSImprovement(Log errLog, FreqOfLNSConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        if (sender.ImprovementType == badImpType)
        {
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Clone helper for HeatRecoveryConstraint; the copy is built only when the model is a
    /// Microgrid.
    /// </summary>
    internal static IModelEntity CloneHeatRecoveryConstraint(HeatRecoveryConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        return new HeatRecoveryConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Reports every other HeatRecoveryConstraint on the sender's microgrid; no tier or phase is
    /// compared.
    /// </summary>
    internal static Log ValidateHeatRecoveryDuplicates(Log errLog, HeatRecoveryConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        // More than one HeatRecoveryConstraint defined on this microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            // Instances of HeatRecoveryConstraint or any type derived from it pass this cast.
            HeatRecoveryConstraint other = constraint as HeatRecoveryConstraint;
            if (other is null)
            {
                continue;
            }

            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// HeatRecoveryConstraint flags MINIMIZE through CheckImprovementType and Standard through its
    /// evaluation check.
    /// </summary>
    internal static Log ValidateHeatRecoveryImprovement(Log errLog, HeatRecoveryConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        if (sender.ImprovementType == badImpType)
        {
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Clone helper for MagOfLNSConstraint, with the same guards as the others.
    /// </summary>
    internal static IModelEntity CloneMagOfLNSConstraint(MagOfLNSConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        return new MagOfLNSConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// A tier-and-phase duplicate scan among MagOfLNSConstraint instances that returns at once for
    /// a sender without a load tier.
    /// </summary>
    internal static Log ValidateMagOfLNSLoadTier(Log errLog, MagOfLNSConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        if (sender.LoadTier is null)
        {
            return errLog;
        }

        // More than one constraint referencing the same load tier and phase on the same microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            MagOfLNSConstraint other = constraint as MagOfLNSConstraint;
            if (other is null)
            {
                continue;
            }

            if (other.LoadTier is null)
            {
                continue;
            }

            // For example, two OVERALL constraints on the same tier each log the other once.
            if (object.ReferenceEquals(other.LoadTier, sender.LoadTier) && other.Phase == sender.Phase)
            {
                object[] entryParams = {
                    UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                    UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                    UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

                LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
            }
        }

        return errLog;
    }

    /// <summary>
    /// MagOfLNSConstraint flags MAXIMIZE through CheckImprovementType; this entry follows whatever
    /// TestImprovementType logged.
    /// </summary>
    internal static Log ValidateMagOfLNSImprovement(Log errLog, MagOfLNSConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);

        if (sender.ImprovementType == badImpType)
        {
            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.GetEnumDisplayValue(sender.ImprovementType, "Name") };

            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Clone helper for MaximumOverloadDurationConstraint; it throws for a null or non-Microgrid
    /// model.
    /// </summary>
    internal static IModelEntity CloneMaximumOverloadDurationConstraint(MaximumOverloadDurationConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        return new MaximumOverloadDurationConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// A type-only duplicate scan. The caller's tag decides whether it logs as ERRS.DUPLICATE_CONS
    /// or as PRMLogTag.MODCI.
    /// </summary>
    internal static Log ValidateMaximumOverloadDurationDuplicates(Log errLog, MaximumOverloadDurationConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);

        // More than one MaximumOverloadDurationConstraint defined on this microgrid.
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
            {
                continue;
            }

            MaximumOverloadDurationConstraint other = constraint as MaximumOverloadDurationConstraint;
            if (other is null)
            {
                continue;
            }

            object[] entryParams = {
                UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString()),
                UtilFuncs.FirstCharUpper(other.GetTypeAndIDString()) };

            // Each other instance on the microgrid produces its own call naming that instance.
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, entryParams);
        }

        return errLog;
    }

    /// <summary>
    /// Clone helper for NaturalGasEfficiencyConstraint. That class's duplicate and improvement
    /// checks go through ReportDuplicateNaturalGasEfficiencyConstraints and
    /// ReportBadNaturalGasEfficiencyImprovementType instead of the helpers above.
    /// </summary>
    internal static IModelEntity CloneNaturalGasEfficiencyConstraint(NaturalGasEfficiencyConstraint toClone, Model forModel, bool copyUID)
    {
        if (forModel is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model.");
        }

        Microgrid microgrid = forModel as Microgrid;
        if (microgrid is null)
        {
            throw new ApplicationError($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a {forModel.GetTypeAndIDString()}");
        }

        // Built through the copy constructor for the checked microgrid, with copyUID passed on
        // unchanged.
        return new NaturalGasEfficiencyConstraint(toClone, microgrid, copyUID);
    }
}
