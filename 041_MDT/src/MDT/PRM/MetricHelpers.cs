using System;
using Common.Entities;
using Common.Exceptions;
using Common.Logging;

using DRANONO;


namespace MDT.PRM
{
    /// <summary>
    /// The checks and copies the metrics share: cloning onto a microgrid, reporting duplicates in
    /// a microgrid, and reporting an unusual improvement type.
    /// </summary>
    internal static class MetricHelpers
    {
        /// <summary>
        /// Copies a microgrid metric for another model, which must be a microgrid. A null model and
        /// a model of any other type throw ApplicationError.
        /// </summary>
        internal static IModelEntity CloneForModel(MicrogridConstraint toClone, Model forModel, bool copyUID)
        {
            if (ReferenceEquals(forModel, null))
                throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");
            Microgrid microgrid = forModel as Microgrid;
            if (ReferenceEquals(microgrid, null))
                throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());
            return (IModelEntity)toClone.Clone(microgrid, copyUID);
        }

        /// <summary>
        /// Copies a water network metric for another model, which must be a water network. A null
        /// model and a model of any other type throw ApplicationError.
        /// </summary>
        internal static IModelEntity CloneForModel(WaterNetworkConstraint toClone, Model forModel, bool copyUID)
        {
            if (ReferenceEquals(forModel, null))
                throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");
            WaterNetwork network = forModel as WaterNetwork;
            if (ReferenceEquals(network, null))
                throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a WaterNetwork model.  Received a " + forModel.GetTypeAndIDString());
            return (IModelEntity)toClone.Clone(network, copyUID);
        }

        /// <summary>
        /// Copies a site metric for another system of systems, which must be a site. A null one and
        /// one of any other type throw ApplicationError.
        /// </summary>
        internal static ISOSEntity CloneForSOS(SiteConstraint toClone, SystemOfSystems forSOS, bool copyUID)
        {
            if (ReferenceEquals(forSOS, null))
                throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null site.");
            Site site = forSOS as Site;
            if (ReferenceEquals(site, null))
                throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Site.  Received a " + forSOS.GetTypeAndIDString());
            return (ISOSEntity)toClone.Clone(site, copyUID);
        }

        /// <summary>The first other metric of exactly the sender's type in the owner (null for none).</summary>
        internal static ModelConstraint FindDuplicate(Model owner, ModelConstraint sender)
        {
            foreach (ModelConstraint constraint in owner.Constraints)
            {
                if (ReferenceEquals(constraint, sender) || ReferenceEquals(constraint, null)) continue;
                if (constraint.GetType() == sender.GetType()) return constraint;
            }
            return null;
        }

        /// <summary>
        /// Logs one entry for every other metric of exactly the sender's type in the model that owns
        /// the sender (the sender itself is skipped).
        /// </summary>
        internal static Log CheckForDuplicates(Log errLog, ModelConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
        {
            Common.Logging.UtilFuncs.ValidateLog(ref errLog);
            Model owner = sender.Model;
            foreach (ModelConstraint constraint in owner.Constraints)
            {
                if (ReferenceEquals(constraint, sender) || ReferenceEquals(constraint, null)) continue;
                if (constraint.GetType() != sender.GetType()) continue;
                errLog = AppendEntry(errLog, LOGENTMGR, errTag, sender, owner, constraint);
            }
            return errLog;
        }

        /// <summary>
        /// Logs one entry for every other metric of exactly the sender's type in the sender's site
        /// that concerns the same mission (for mission metrics).
        /// </summary>
        internal static Log CheckForDuplicates(Log errLog, SiteConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
        {
            Common.Logging.UtilFuncs.ValidateLog(ref errLog);
            SiteMissionConstraint mission = sender as SiteMissionConstraint;
            foreach (Constraint constraint in sender.Site.Constraints)
            {
                if (ReferenceEquals(constraint, sender) || ReferenceEquals(constraint, null)) continue;
                if (constraint.GetType() != sender.GetType()) continue;
                SiteMissionConstraint other = constraint as SiteMissionConstraint;
                if (mission != null && other != null && !ReferenceEquals(mission.Mission, other.Mission)) continue;
                errLog = AppendEntry(errLog, LOGENTMGR, errTag, sender, sender.Site, constraint);
            }
            return errLog;
        }

        /// <summary>
        /// Logs the entry of errTag for a metric: its type and name, its owner's, and a third value
        /// (another entity's type and name, or an improvement type's display name).
        /// </summary>
        internal static Log AppendEntry(Log errLog, LogEntryManager<int> LOGENTMGR, int errTag, Entity metric, Entity owner, object third)
        {
            Common.Logging.UtilFuncs.ValidateLog(ref errLog);
            string thirdText;
            Entity entity = third as Entity;
            if (entity != null) thirdText = Common.Util.UtilFuncs.FirstCharUpper(entity.GetTypeAndIDString());
            else if (third is ImprovementType) thirdText = Common.Util.UtilFuncs.GetEnumDisplayValue((ImprovementType)third, "Name");
            else thirdText = Convert.ToString(third);
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, metric, Driver.LogEntryRegistry,
                Common.Util.UtilFuncs.FirstCharUpper(metric.GetTypeAndIDString()),
                Common.Util.UtilFuncs.FirstCharUpper(ReferenceEquals(owner, null) ? string.Empty : owner.GetTypeAndIDString()),
                thirdText);
            return errLog;
        }

        /// <summary>
        /// Runs the general improvement-type test, then logs an entry when the sender's
        /// improvement type is the unusual one given.
        /// </summary>
        internal static Log CheckImprovementType(Log errLog, MicrogridConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
        {
            errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
            if (sender.ImprovementType == badImpType) AddImprovementEntry(errLog, sender, errTag, LOGENTMGR);
            return errLog;
        }

        /// <summary>
        /// Runs the general improvement-type test, then logs an entry when the metric's
        /// improvement type goes against the expected direction: maximizing a metric expected to
        /// be minimized, or the other way round (seeking a value is always accepted then).
        /// </summary>
        internal static Log CheckImprovementType(this ResponseFunction metric, Log errLog, int errTag, ImprovementType expected, LogEntryManager<int> LOGENTMGR)
        {
            errLog = metric.TestImprovementType(metric.ImprovementType, errLog);
            ImprovementType actual = metric.ImprovementType;
            bool unusual;
            if (expected == ImprovementType.MINIMIZE) unusual = actual == ImprovementType.MAXIMIZE;
            else if (expected == ImprovementType.MAXIMIZE) unusual = actual == ImprovementType.MINIMIZE;
            else unusual = actual != expected;
            if (unusual) AddImprovementEntry(errLog, metric, errTag, LOGENTMGR);
            return errLog;
        }

        /// <summary>
        /// The same check as CheckImprovementType, for a metric of type T, with the expected
        /// improvement type given last.
        /// </summary>
        internal static Log CheckImprovementTypeIn<T>(this T metric, Log errLog, int errTag, LogEntryManager<int> LOGENTMGR, ImprovementType expected)
            where T : ResponseFunction
        {
            return metric.CheckImprovementType(errLog, errTag, expected, LOGENTMGR);
        }

        /// <summary>The owner a metric names in its messages: its microgrid, site or model.</summary>
        private static Entity OwnerOf(ResponseFunction metric)
        {
            MicrogridConstraint mc = metric as MicrogridConstraint;
            if (!ReferenceEquals(mc, null)) return mc.Microgrid;
            SiteConstraint sc = metric as SiteConstraint;
            if (!ReferenceEquals(sc, null)) return sc.Site;
            IModelEntity me = metric as IModelEntity;
            return me == null ? null : me.Model;
        }

        private static void AddImprovementEntry(Log errLog, ResponseFunction metric, int errTag, LogEntryManager<int> LOGENTMGR)
        {
            AppendEntry(errLog, LOGENTMGR, errTag, metric, OwnerOf(metric), metric.ImprovementType);
        }
    }
}
