/*
 * A Clone override and a calculation check for MaximumOverloadDurationConstraint. Module1 passes
 * every other such constraint on the microgrid to the log manager, and base validation then runs
 * on the same log.
 */
using DRANONO;
using Common.Logging;

namespace MDT.PRM
{
    public partial class MaximumOverloadDurationConstraint : MicrogridConstraint, PRMInterface
    {
		/// <summary>
		/// Sealed; copyUID defaults to false.
		/// </summary>
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneMaximumOverloadDurationConstraint(this, forModel, copyUID);
		}

        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            const int errTag = (int)PRMLogTag.MODCI;

            // Case 5: More than one MaximumOverloadDurationConstraint defined on this microgrid.
            errLog = Module1.ValidateMaximumOverloadDurationDuplicates(errLog, this, errTag, LOGENTMGR);

            return base.ODCalculateFunction_ValidateConstraint(errLog);
        }
    }
}
