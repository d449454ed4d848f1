/*
 * Validation hooks and a Clone override for FreqOfLNSConstraint, delegating to Module1. Duplicates
 * with the same tier and phase are logged, and base validation follows only when a load tier is
 * set. The improvement check flags Standard.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class FreqOfLNSConstraint : MicrogridConstraint, PRMInterface
    {
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneFreqOfLNSConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            const int errTag = (int)PRMLogTag.FLNSI;

            // Case 5: More than one constraint referencing the same load tier and phase on the same microgrid.
            errLog = Module1.ValidateFreqOfLNSLoadTier(errLog, this, errTag, LOGENTMGR);

            // A constraint with no tier is never scanned for duplicates and skips base validation
            // entirely.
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

            // Standard is the flagged type here, whereas CheckImprovementType flags MAXIMIZE.
            return Module1.ValidateFreqOfLNSImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
