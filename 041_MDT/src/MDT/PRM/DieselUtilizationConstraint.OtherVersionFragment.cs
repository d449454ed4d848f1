/*
 * Validation hooks and a Clone override for DieselUtilizationConstraint, each delegating to
 * Module1. Duplicates are checked before base validation, and the improvement check flags
 * Standard.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class DieselUtilizationConstraint : MicrogridConstraint, PRMInterface
    {
		/// <summary>
		/// Sealed, with copyUID defaulting to false, which is passed on unchanged to the Module1
		/// clone helper.
		/// </summary>
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneDieselUtilizationConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            const int errTag = (int)PRMLogTag.DUCI;

            // Case 5: More than one DieselUtilizationConstraint defined on this microgrid.
            errLog = Module1.ValidateDieselUtilizationDuplicates(errLog, this, errTag, LOGENTMGR);

            // Base validation receives the log that the duplicate scan filled.
            return base.ODCalculateFunction_ValidateConstraint(errLog);
        }

        public override Log ODEvaluateRF_ValidateConstraint(Log errLog)
        {
            // Wrong improvement type.
            const int errTag = (int)PRMLogTag.BIT;

            return Module1.ValidateDieselUtilizationImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
