using System;
using Common.Logging;

namespace Common.Distributions
{
    /// <summary>
    /// Runs the native parameter checks of the distributions so that a failed check is logged
    /// rather than thrown, and refuses the use of a distribution whose checks fail.
    /// </summary>
    internal static unsafe class DistributionChecks
    {
        /// <summary>A native check of one parameter or of a relation between parameters.</summary>
        internal delegate bool NativeCheck(sbyte* function, double* result);

        /// <summary>
        /// Runs the check with the error manager logging into errLog, so the message of a failed
        /// check lands there as an error entry.
        /// </summary>
        internal static Log Run(Log errLog, string function, NativeCheck check)
        {
            using (Module1.LogErrorsTo(errLog))
            {
                double result;
                check(Module1.Text(function), &result);
            }
            return errLog;
        }

        /// <summary>Throws when the distribution's checks log an error.</summary>
        internal static void VerifyUsable(IDistribution dist)
        {
            Log errLog = dist.CheckDistribution(new Log());
            if (errLog.HasErrors)
            {
                throw new InvalidOperationException("The distribution " + dist.ToString() + " cannot be used: " + errLog.ToString());
            }
        }
    }
}
