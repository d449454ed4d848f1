/*
 * Checks the Normal, Uniform and Gamma distributions against closed-form values, and checks their
 * error handling, serialization and disposal. MeanOf averages n draws from a seeded generator so
 * that sample means can be compared to the exact mean to one decimal place. One generator is
 * shared through the first test, so later draws depend on earlier ones.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Common.Distributions;
using Common.Random;
using Xunit;

namespace Tests.CS
{
    public class DistributionsTests
    {
        private static double MeanOf(IDistribution d, IRandomNumberGenerator g, int n)
        {
            double s = 0;
            // Sums n draws and divides by n. An n of zero gives NaN from 0.0 / 0.
            for (int i = 0; i < n; i++) s += d.NextRandom(g);
            return s / n;
        }

        [Fact]
        public void NormalUniformAndGammaGiveTheirPdfCdfQuantileAndMean()
        {
            var gen = new MersenneTwister19937(12345);
            IDistribution n = new Normal(10.0, 2.0);
            // Normal(10, 2) peaks at its mean with density 1/(2·√(2π)). The CDF at 12 is one
            // standard deviation up, and the 0.975 quantile is 10 + 2·1.96.
            Assert.Equal(1.0 / (2.0 * Math.Sqrt(2 * Math.PI)), n.PDF(10.0), 12);
            Assert.Equal(0.841344746068543, n.CDF(12.0), 12);
            Assert.Equal(10.0 + 2.0 * 1.959963984540054, n.Quantile(0.975), 9);
            Assert.Equal(10.0, MeanOf(n, gen, 40000), 1);
            IDistribution u = new Uniform(2.0, 6.0);
            // Uniform on 2 to 6 has density 1/4. The CDF at 3 is 1/4, the 0.75 quantile is 2 +
            // 0.75·4 = 5, and the mean is 4.
            Assert.Equal(0.25, u.PDF(3.0), 12);
            Assert.Equal(0.25, u.CDF(3.0), 12);
            Assert.Equal(5.0, u.Quantile(0.75), 12);
            Assert.Equal(4.0, MeanOf(u, gen, 40000), 1);
            IDistribution g = new Gamma(2.0, 3.0);
            // With shape 2 and scale 3, the density at 3 is 3·e^-1/9 = e^-1/3. The CDF is 1 −
            // e^-1·(1 + 1) = 1 − 2e^-1, the quantile inverts that back to 3, and the mean is 2·3 =
            // 6.
            Assert.Equal(Math.Exp(-1.0) / 3.0, g.PDF(3.0), 12);
            Assert.Equal(1.0 - 2.0 * Math.Exp(-1.0), g.CDF(3.0), 12);
            Assert.Equal(3.0, g.Quantile(1.0 - 2.0 * Math.Exp(-1.0)), 9);
            Assert.Equal(6.0, MeanOf(g, gen, 40000), 1);
        }

        [Fact]
        public void NegativeScaleIsRefusedAsTheErrorBehaviorSays()
        {
            var ex = Assert.ThrowsAny<Exception>(() => new Gamma(2.0, -1.0));
            Assert.Equal("Scale parameter is -1, but must be > 0 !", ex.Message);
            var n = new Normal(0.0, 1.0);
            string reason = null;
            n.ChangeStandardDeviationCanceled += (s, a) => reason = a.Log.ToString();
            // By default an invalid standard deviation is refused: the old value 1 stays and the
            // canceled event carries the message.
            n.StandardDeviation = -2.0;
            Assert.Equal(1.0, n.StandardDeviation);
            Assert.Contains("Scale parameter is -2, but must be > 0 !", reason);
            // With Log behavior, the check reports errors and the distribution is marked not
            // usable.
            var logged = new Normal(0.0, 1.0) { CurrentErrorBehavior = IDistribution.ErrorBehavior.Log };
            logged.StandardDeviation = -2.0;
            Assert.True(logged.CheckDistribution().HasErrors);
            Assert.False(logged.IsUsable);
        }

        [Fact]
        public void ADeserializedDistributionReportsAParameterChangeOnce()
        {
            var ms = new MemoryStream();
            new BinaryFormatter().Serialize(ms, new Gamma(2.0, 3.0));
            ms.Position = 0;
            var g = (Gamma)new BinaryFormatter().Deserialize(ms);
            int changes = 0;
            g.ChangedParameter += (s, a) => changes++;
            g.Shape = 4.0;
            Assert.Equal(1, changes);
        }

        [Fact]
        public void AVariateGeneratorAndADistributionCanBeDisposedTwice()
        {
            var g = (IDisposable)new Normal(10.0, 2.0).VariateGenerator(new MersenneTwister19937(1));
            g.Dispose();
            g.Dispose();
            var d = new Gamma(2.0, 3.0);
            d.NextRandom(new MersenneTwister19937(1));
            d.Dispose();
            d.Dispose();
        }
    }
}
