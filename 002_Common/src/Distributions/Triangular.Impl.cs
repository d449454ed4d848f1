/*
 * Builds the triangular distribution on a native object, checks its three parameters into logs and
 * draws variates from it. The constructor makes the native object through Reset, then attaches its
 * own handlers to the change events of lower, mode and upper. Each check reads the current
 * parameter values and passes one Module1 check, under a qualified name, to DistributionChecks.Run
 * along with the caller's log. CheckDistribution runs all six checks into one log, and IsUsable
 * reports whether that log holds errors. The draws call VerifyUsable before they build or reuse
 * the sampler, which is made lazily.
 */
using Common.Logging;
using Common.Random;

namespace Common.Distributions
{
    public partial class Triangular
    {
        /// <summary>
        /// The base gets no native object. Reset makes the first one from the arguments, which runs
        /// the native parameter checks under the current error behavior before any handler is
        /// attached.
        /// </summary>
        public unsafe Triangular(double lower, double mode, double upper) : base((boost.math.triangular_distribution*)null)
        {
            // No sampler exists yet: RandomDistribution builds one from the current parameters on
            // its first call.
            this._rngDist = null;
            Reset(lower, mode, upper);
            // Each parameter gets four handlers: changing, after changing, changed and canceled,
            // for lower, mode and upper in turn.
            this.ChangingLower += me_ChangingLower;
            this.AfterChangingLower += me_AfterChangingLower;
            this.ChangedLower += me_ChangedLower;
            this.ChangeLowerCanceled += me_ChangeLowerCanceled;
            this.ChangingMode += me_ChangingMode;
            this.AfterChangingMode += me_AfterChangingMode;
            this.ChangedMode += me_ChangedMode;
            this.ChangeModeCanceled += me_ChangeModeCanceled;
            this.ChangingUpper += me_ChangingUpper;
            this.AfterChangingUpper += me_AfterChangingUpper;
            this.ChangedUpper += me_ChangedUpper;
            this.ChangeUpperCanceled += me_ChangeUpperCanceled;
        }

        /// <summary>Replaces the native distribution with one of the given parameters.</summary>
        protected unsafe void Reset(double lower, double mode, double upper)
        {
            // The native constructor reports bad parameters through the error manager. The scope
            // applies this distribution's behavior to that one call and restores the previous
            // behavior afterwards.
            using (Module1.Errors(CurrentErrorBehavior))
            {
                Reset(Module1.NewTriangular(lower, mode, upper));
            }
        }

        public override bool IsUsable
        {
            // Runs every check into a new log and is true only when that log holds no errors.
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        /// <summary>
        /// Checks into a fresh log and returns its first entry, or LogEntry.NULL_ENTRY when nothing
        /// was logged.
        /// </summary>
        public LogEntry CheckLower() { return System.Linq.Enumerable.FirstOrDefault(CheckLower(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckLower(Log errLog)
        {
            double x = Lower;
            // The lambda receives a function name and a result slot and hands them, with the value
            // read above, to Module1.CheckLower.
            return DistributionChecks.Run(errLog, "Common::Distributions::Triangular::Lower",
                                          (fn, r) => Module1.CheckLower(fn, x, r));
        }

        public LogEntry CheckMode() { return System.Linq.Enumerable.FirstOrDefault(CheckMode(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckMode(Log errLog)
        {
            double x = Mode;
            return DistributionChecks.Run(errLog, "Common::Distributions::Triangular::Mode",
                                          (fn, r) => Module1.CheckMode(fn, x, r));
        }

        public LogEntry CheckUpper() { return System.Linq.Enumerable.FirstOrDefault(CheckUpper(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckUpper(Log errLog)
        {
            double x = Upper;
            return DistributionChecks.Run(errLog, "Common::Distributions::Triangular::Upper",
                                          (fn, r) => Module1.CheckUpper(fn, x, r));
        }

        public LogEntry CheckLowerModeRelationship() { return System.Linq.Enumerable.FirstOrDefault(CheckLowerModeRelationship(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckLowerModeRelationship(Log errLog)
        {
            // Not strict: a mode equal to lower passes, and a non-finite value passes here because
            // CheckLower or CheckMode reports it.
            double lower = Lower, mode = Mode;
            return DistributionChecks.Run(errLog, "Common::Distributions::Triangular::Lower,Mode",
                (fn, r) => Module1.CheckModeAboveLower(fn, lower, mode, r));
        }

        public LogEntry CheckModeUpperRelationship() { return System.Linq.Enumerable.FirstOrDefault(CheckModeUpperRelationship(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckModeUpperRelationship(Log errLog)
        {
            double mode = Mode, upper = Upper;
            return DistributionChecks.Run(errLog, "Common::Distributions::Triangular::Mode,Upper",
                (fn, r) => Module1.CheckModeBelowUpper(fn, mode, upper, r));
        }

        public LogEntry CheckLowerUpperRelationship() { return System.Linq.Enumerable.FirstOrDefault(CheckLowerUpperRelationship(new Log())) ?? LogEntry.NULL_ENTRY; }

        public unsafe Log CheckLowerUpperRelationship(Log errLog)
        {
            double lower = Lower, upper = Upper;
            // Strict: a lower bound equal to upper fails.
            return DistributionChecks.Run(errLog, "Common::Distributions::Triangular::Lower,Upper",
                (fn, r) => Module1.CheckLowerBelowUpper(fn, lower, upper, r));
        }

        public override Log CheckDistribution(Log errLog)
        {
            // Every check runs into the same log, whatever the earlier ones found. With lower 5,
            // mode 3 and upper 4, the value checks pass. Lower-upper fails because 5 is not below
            // 4, and lower-mode fails because 3 is below 5. Mode-upper passes, so two entries are
            // logged.
            CheckLower(errLog);
            CheckMode(errLog);
            CheckUpper(errLog);
            CheckLowerUpperRelationship(errLog);
            CheckLowerModeRelationship(errLog);
            return CheckModeUpperRelationship(errLog);
        }

        protected override void VerifyUsable()
        {
            DistributionChecks.VerifyUsable(this);
        }

        /// <summary>The boost.random distribution that draws the variates, made on first use.</summary>
        private unsafe boost.random.triangle_distribution* RandomDistribution()
        {
            // Built from Lower, Mode and Upper as they are on first use, then reused while
            // _rngDist stays non-null.
            if (_rngDist == null) _rngDist = Module1.NewTriangularRng(Lower, Mode, Upper);
            return _rngDist;
        }

        public override unsafe double NextRandom(IRandomNumberGenerator gen)
        {
            // Verification comes first, so no sampler is built or drawn from before it.
            VerifyUsable();
            return NextVariate(RandomDistribution(), gen);
        }

        public override unsafe IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return CreateVariateGenerator(RandomDistribution(), gen);
        }
    }
}
