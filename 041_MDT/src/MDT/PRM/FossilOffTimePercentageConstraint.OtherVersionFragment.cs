/*
 * Validation hooks and a Clone override for FossilOffTimePercentageConstraint, all delegating to
 * Module1. Duplicates on the microgrid are logged before base validation, and the improvement
 * check flags Standard under the BIT tag.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class FossilOffTimePercentageConstraint : MicrogridConstraint, PRMInterface
    {
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneFossilOffTimePercentageConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            // This is the same duplicate helper that CheckForDuplicates uses, here logging under
            // this PRM tag instead of ERRS.DUPLICATE_CONS.
            const int errTag = (int)PRMLogTag.FOTPCI;

            // Case 5: More than one FossilOffTimePercentageConstraint defined on this microgrid.
            errLog = Module1.ValidateFossilOffTimeDuplicates(errLog, this, errTag, LOGENTMGR);

            return base.ODCalculateFunction_ValidateConstraint(errLog);
        }

        public override Log ODEvaluateRF_ValidateConstraint(Log errLog)
        {
            // Wrong improvement type.
            const int errTag = (int)PRMLogTag.BIT;

            return Module1.ValidateFossilOffTimeImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
