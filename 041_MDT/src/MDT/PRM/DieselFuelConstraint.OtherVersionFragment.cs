/*
 * Validation hooks for a DieselFuelConstraint. The calculation check scans the owning microgrid's
 * constraints and passes each other DieselFuelConstraint to the log manager as a duplicate, then
 * hands the log to base validation. The evaluation check gives the improvement-type test to
 * Module1, with Standard as the flagged type.
 */
using DRANONO;
using Common.Logging;
using UtilFuncs = Common.Util.UtilFuncs;

namespace MDT.PRM
{
    public partial class DieselFuelConstraint : MicrogridConstraint, PRMInterface
    {
        public override Log ODCalculateFunction_ValidateConstraint(Log errLog)
        {
            // Passed by ref, so the scan below adds entries to whatever log this leaves in errLog.
            Common.Logging.UtilFuncs.ValidateLog(ref errLog);

            const int errTag = (int)PRMLogTag.DCFI;

            // Case 5: More than one DieselFuelConstraint defined on this microgrid.
            foreach (ModelConstraint constraint in Microgrid.Constraints)
            {
                // Skipping this instance keeps it from being reported as its own duplicate.
                if (constraint is null ||
                    object.ReferenceEquals(constraint, this))
                {
                    continue;
                }
                else if (constraint is not DieselFuelConstraint)
                {
                    continue;
                }
                else
                {
                    string[] entryParams = {
                        UtilFuncs.FirstCharUpper(GetTypeAndIDString()),
                        UtilFuncs.FirstCharUpper(Microgrid.GetTypeAndIDString()),
                        UtilFuncs.FirstCharUpper(constraint.GetTypeAndIDString()) };

                    // There is one call per other DieselFuelConstraint, so with three on the
                    // microgrid this one makes two calls.
                    LOGENTMGR.AddEntryIf(errTag, errLog, this, Driver.LogEntryRegistry, entryParams);
                }
            }

            return base.ODCalculateFunction_ValidateConstraint(errLog);
        }

        public override Log ODEvaluateRF_ValidateConstraint(Log errLog)
        {
            // Wrong improvement type.
            const int errTag = (int)PRMLogTag.BIT;

            return Module1.ValidateDieselFuelImprovement(errLog, this, errTag, ImprovementType.Standard, LOGENTMGR);
        }
    }
}
