/*
 * Validation hooks and a Clone override for EnergyAvailabilityConstraint, delegating to Module1.
 * Duplicates with the same tier and phase are logged first, and base validation then runs only
 * when a load tier is set. The improvement check flags Standard.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class EnergyAvailabilityConstraint : MicrogridConstraint, PRMInterface
    {
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneEnergyAvailabilityConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            const int errTag = (int)PRMLogTag.ELMAI;

            // Case 5: More than one constraint referencing the same load tier and phase on the same microgrid.
            errLog = Module1.ValidateEnergyAvailabilityLoadTier(errLog, this, errTag, LOGENTMGR);

            // Without a load tier the duplicate scan logs nothing and base validation is skipped,
            // so the log comes back as the scan left it.
            if(LoadTier is null)
            {
                return errLog;
            }

            return base.ODCalculateFunction_ValidateConstraint(errLog);
        }

        public override Log ODEvaluateRF_ValidateConstraint(Log errLog)
        {
            // Wrong improvement type.
            const int errTag = (int)PRMLogTag.BIT;

            return Module1.ValidateEnergyAvailabilityImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
