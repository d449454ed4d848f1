/*
 * Builds the uniform distribution on a native object of two bounds, checks the bounds into logs
 * and draws variates from it. The constructor makes the native object through Reset, then attaches
 * its own handlers to the change events of lower and upper. CheckDistribution runs the lower,
 * upper and order checks into one log, and IsUsable is true when that log has no errors. The draws
 * verify the object before they build or reuse the sampler, which is made lazily.
 */
using Common.Logging;
using Common.Random;

namespace Common.Distributions
{
    public partial class Uniform
    {
        /// <summary>
        /// The base starts without a native object; Reset makes it from the arguments, which runs
        /// the native parameter checks.
        /// </summary>
        public unsafe Uniform(double lower, double upper) : base((boost.math.DistributionImpl*)null)
        {
            // Cleared so that RandomDistribution makes the sampler on its first call.
            _rngDist = null;
            Reset(lower, upper);
            ChangingLower += me_ChangingLower;
            AfterChangingLower += me_AfterChangingLower;
            ChangedLower += me_ChangedLower;
            ChangeLowerCanceled += me_ChangeLowerCanceled;
            ChangingUpper += me_ChangingUpper;
            AfterChangingUpper += me_AfterChangingUpper;
            ChangedUpper += me_ChangedUpper;
            ChangeUpperCanceled += me_ChangeUpperCanceled;
        }

        /// <summary>Replaces the native distribution with one of the given bounds.</summary>
        protected unsafe void Reset(double lower, double upper)
        {
            // The scope applies this distribution's error behavior to the checks that NewUniform
            // runs and restores the previous behavior when left.
            using (Module1.Errors(CurrentErrorBehavior))
            {
                Reset(Module1.NewUniform(lower, upper));
            }
        }

        public override bool IsInvariant
        {
            // Always false, whatever the bounds.
            get { return false; }
        }

        public override bool IsUsable
        {
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        public LogEntry CheckLower() { return System.Linq.Enumerable.FirstOrDefault(CheckLower(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckLower(Log errLog)
        {
            double x = Lower;
            return DistributionChecks.Run(errLog, "Common::Distributions::Uniform::Lower", (fn, r) => Module1.CheckLower(fn, x, r));
        }

        public LogEntry CheckUpper() { return System.Linq.Enumerable.FirstOrDefault(CheckUpper(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckUpper(Log errLog)
        {
            double x = Upper;
            return DistributionChecks.Run(errLog, "Common::Distributions::Uniform::Upper", (fn, r) => Module1.CheckUpper(fn, x, r));
        }

        public LogEntry CheckLowerUpperRelationship() { return System.Linq.Enumerable.FirstOrDefault(CheckLowerUpperRelationship(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckLowerUpperRelationship(Log errLog)
        {
            double lower = Lower, upper = Upper;
            // Strict: equal bounds, say 3 and 3, fail. A non-finite bound passes here and is
            // reported only by its own check.
            return DistributionChecks.Run(errLog, "Common::Distributions::Uniform::Lower,Upper",
                                          (fn, r) => Module1.CheckLowerBelowUpper(fn, lower, upper, r));
        }

        public override Log CheckDistribution(Log errLog)
        {
            // All three checks run into the same log, even after one fails.
            CheckLower(errLog);
            CheckUpper(errLog);
            return CheckLowerUpperRelationship(errLog);
        }

        protected override void VerifyUsable()
        {
            DistributionChecks.VerifyUsable(this);
        }

        /// <summary>The boost.random distribution that draws the variates, made on first use.</summary>
        private unsafe boost.RngDistribution* RandomDistribution()
        {
            // Built from the bounds as they are on first use, then reused while _rngDist is
            // non-null.
            if (_rngDist == null) _rngDist = Module1.NewUniformRng(Lower, Upper);
            return _rngDist;
        }

        public override unsafe double NextRandom(IRandomNumberGenerator gen)
        {
            // Verified first, so no sampler is built or drawn from before the bounds are checked.
            VerifyUsable();
            return NextRandomFromEngine(RandomDistribution(), gen);
        }

        public override unsafe IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return CreateVariateGenerator(RandomDistribution(), gen);
        }
    }
}
