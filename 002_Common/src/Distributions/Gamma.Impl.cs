/*
 * Builds a gamma distribution from shape and scale in native code, checks both parameters, and
 * draws variates once those checks pass. The draws come from a native sampler made on first use.
 * The constructor creates the native object first and then attaches this object's handlers to the
 * shape and scale events.
 */
using Common.Logging;
using Common.Random;
using boost.math.policies;

namespace Common.Distributions
{
    public unsafe partial class Gamma
    {
        public Gamma(double shape, double scale) : base((boost.math.gamma_distribution*)null)
        {
            // Cleared before Reset, which rebuilds the native object from the given values.
            _rngDist = null;
            Reset(shape, scale);
            // Attaches this object's own handlers to all eight shape and scale events.
            ChangingShape += me_ChangingShape;
            AfterChangingShape += me_AfterChangingShape;
            ChangedShape += me_ChangedShape;
            ChangeShapeCanceled += me_ChangeShapeCanceled;
            ChangingScale += me_ChangingScale;
            AfterChangingScale += me_AfterChangingScale;
            ChangedScale += me_ChangedScale;
            ChangeScaleCanceled += me_ChangeScaleCanceled;
        }

        /// <summary>Replaces the native distribution with one of the given parameters.</summary>
        protected void Reset(double shape, double scale)
        {
            // Native errors during creation follow the object's current error behavior.
            using (Module1.Errors(CurrentErrorBehavior))
            {
                Reset(Module1.NewGamma(shape, scale));
            }
        }

        public override bool IsUsable
        {
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        public Log CheckShape()
        {
            return CheckShape(new Log());
        }

        public Log CheckShape(Log errLog)
        {
            double shape = Shape;
            // Unlike the scale check, the shape check passes no policy.
            return DistributionChecks.Run(errLog, "Common::Distributions::Gamma::Shape",
                                          (fn, r) => Module1.CheckGammaShape(fn, shape, r));
        }

        public Log CheckScale()
        {
            return CheckScale(new Log());
        }

        public Log CheckScale(Log errLog)
        {
            double scale = Scale;
            return DistributionChecks.Run(errLog, "Common::Distributions::Gamma::Scale", (fn, r) =>
            {
                DefaultPolicy pol;
                return Module1.CheckScale(fn, scale, r, &pol);
            });
        }

        public override Log CheckDistribution(Log errLog)
        {
            // Both checks run against the same errLog, so problems in either parameter are
            // gathered together.
            CheckShape(errLog);
            return CheckScale(errLog);
        }

        protected override void VerifyUsable()
        {
            DistributionChecks.VerifyUsable(this);
        }

        /// <summary>The boost.random distribution that draws the variates, made on first use.</summary>
        private gamma_rng* RandomDistribution()
        {
            // Made from the current Shape and Scale on first use and reused afterwards.
            if (_rngDist == null) _rngDist = Module1.NewGammaRng(Shape, Scale);
            return _rngDist;
        }

        public override double NextRandom(IRandomNumberGenerator gen)
        {
            // Checked first, so no sampler is built from invalid parameters.
            VerifyUsable();
            return NextGammaVariate(RandomDistribution(), gen);
        }

        public override IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return CreateVariateGenerator(RandomDistribution(), gen);
        }
    }
}
