/*
 * Validation hooks and a Clone override for MagOfLNSConstraint, delegating to Module1. Duplicates
 * sharing load tier and phase are logged, base validation runs only for a constraint with a load
 * tier, and the improvement check flags Standard.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class MagOfLNSConstraint : MicrogridConstraint, PRMInterface
    {
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneMagOfLNSConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            const int errTag = (int)PRMLogTag.MLNSI;

            // Case 5: More than one constraint referencing the same load tier and phase on the same microgrid.
            errLog = Module1.ValidateMagOfLNSLoadTier(errLog, this, errTag, LOGENTMGR);

            // The scan also returns early for a null tier, so this case yields no entries and no
            // base checks.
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

            return Module1.ValidateMagOfLNSImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
