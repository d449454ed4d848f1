/*
 * Validates the single fixed value of a Fixed distribution through the shared check runner, and
 * counts the distribution usable only when that check reports no errors.
 */
using Common.Logging;
using boost.math.policies;

namespace Common.Distributions
{
    public partial class Fixed
    {
        public virtual bool IsUsable
        {
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        public Log CheckFixedValue()
        {
            return CheckFixedValue(new Log());
        }

        public unsafe Log CheckFixedValue(Log errLog)
        {
            double x = FixedValue;
            // The value is captured before the callback, which gets a default policy that lives
            // only for that call.
            return DistributionChecks.Run(errLog, "Common::Distributions::Fixed::FixedValue", (fn, r) =>
            {
                DefaultPolicy pol;
                return Module1.CheckFixedValue(fn, x, r, &pol);
            });
        }

        public virtual Log CheckDistribution(Log errLog)
        {
            return CheckFixedValue(errLog);
        }

    }
}
