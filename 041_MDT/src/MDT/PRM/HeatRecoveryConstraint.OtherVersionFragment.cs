/*
 * Validation hooks and a Clone override for HeatRecoveryConstraint, each delegating to Module1.
 * Any other HeatRecoveryConstraint on the microgrid is logged before base validation, and the
 * improvement check flags Standard.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class HeatRecoveryConstraint : MicrogridConstraint, PRMInterface
    {
		/// <summary>
		/// Sealed, so subclasses keep this routing; omitting copyUID passes false.
		/// </summary>
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneHeatRecoveryConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            const int errTag = (int)PRMLogTag.HRCI;

            // Case 5: More than one HeatRecoveryConstraint defined on this microgrid.
            errLog = Module1.ValidateHeatRecoveryDuplicates(errLog, this, errTag, LOGENTMGR);

            // Runs after the duplicate scan, on the log that the scan returned.
            return base.ODCalculateFunction_ValidateConstraint(errLog);
        }

        public override Log ODEvaluateRF_ValidateConstraint(Log errLog)
        {
            // Wrong improvement type.
            const int errTag = (int)PRMLogTag.BIT;

            return Module1.ValidateHeatRecoveryImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
