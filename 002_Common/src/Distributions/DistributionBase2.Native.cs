using System;
using Common.Random;
using Common.Util;

namespace Common.Distributions
{
    // The members of the binomial base that the native template supplied: access to the native
    // distribution, its functions and moments, its variates, copying and release.
    public abstract partial class DistributionBase2
    {
        /// <summary>The native distribution object behind this one.</summary>
        protected unsafe boost.math.binomial_distribution* BoostImpl()
        {
            return _boostImpl;
        }

        /// <summary>Copies the native distribution, the units and the error behavior of another.</summary>
        protected unsafe DistributionBase2(DistributionBase2 copy) : this(Module1.NativeCopy(copy._boostImpl))
        {
            _units = copy._units;
            _currBehavior = copy._currBehavior;
        }

        /// <summary>The native functions of the distribution, reporting errors with the current behavior.</summary>
        private unsafe BoostMath NativeMath()
        {
            return Module1.BinomialMath(_boostImpl, CurrentErrorBehavior);
        }

        public virtual double PDF(double x) { return NativeMath().Pdf(x); }
        public virtual double CDF(double x) { return NativeMath().Cdf(x); }
        public virtual double CDF_C(double x) { return NativeMath().CdfC(x); }
        public virtual double Quantile(double p) { return NativeMath().Quantile(p); }
        public virtual double Quantile_C(double q) { return NativeMath().QuantileC(q); }
        public virtual double Hazard(double x) { return NativeMath().Hazard(x); }
        public virtual double CHF(double x) { return NativeMath().Chf(x); }
        public virtual double Mean() { return NativeMath().Mean(); }
        public virtual double Median() { return NativeMath().Median(); }
        public virtual double Mode() { return NativeMath().Mode(); }
        public virtual double Variance() { return NativeMath().Variance(); }
        public virtual double StandardDeviation() { return NativeMath().StandardDeviation(); }
        public virtual double Skewness() { return NativeMath().Skewness(); }
        public virtual double Kurtosis() { return NativeMath().Kurtosis(); }
        public virtual double KurtosisExcess() { return NativeMath().KurtosisExcess(); }

        public virtual double CoefficientOfVariation() { return StandardDeviation() / Mean(); }

        public virtual Pair<double, double> Support() { return NativeMath().Support(); }

        public virtual Pair<double, double> Range() { return NativeMath().Range(); }

        /// <summary>One variate of the random distribution drawn with the generator, shifted by location.</summary>
        protected unsafe double SampleBoost(boost.random.binomial_distribution* rng, IRandomNumberGenerator gen, double location)
        {
            // A variate generator on the stack, as the native code makes one for a single draw.
            boost.random.binomial_generator g = new boost.random.binomial_generator { dist = *rng };
            Module1.AllocRandomGenerator((RandomGeneratorRoot*)&g.engine, gen);
            try
            {
                return Module1.SampleVariate(&g) + location;
            }
            finally
            {
                Module1.ReleaseEngineWrapper(&g.engine);
            }
        }

        /// <summary>Frees the native distribution.</summary>
        private unsafe void ReleaseBoostImpl()
        {
            Module1.delete(_boostImpl, (ulong)sizeof(boost.math.binomial_distribution));
            _boostImpl = null;
        }

        private partial class LocatedVariateGenerator
        {
            internal unsafe LocatedVariateGenerator(boost.random.binomial_distribution* rng, IRandomNumberGenerator gen, double location)
            {
                _bvg = Module1.NewBinomialGenerator(rng, gen);
                _location = location;
            }
        }
    }
}
