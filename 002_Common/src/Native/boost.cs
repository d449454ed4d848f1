// Stands in for the native boost.math and boost.random objects behind the C++/CLI wrappers of
// Common.Distributions, which can't be had: each is a plain unsafe struct holding the parameters
// the native object holds, allocated and freed by Module1 (Module1.Native.cs), whose managed
// bodies do the work the native functions did.
using System.Runtime.InteropServices;
using Common.Distributions.detail;

namespace boost.math.policies
{
    /// <summary>The error policy of the double-precision functions (errors go to the user handlers).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct DefaultPolicy { }

    /// <summary>The error policy that promotes double arguments to a wider type internally.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct PromotePolicy { }
}

namespace boost.math
{
    /// <summary>
    /// A one- or two-parameter distribution: bernoulli (first = success fraction), exponential
    /// (first = lambda) or uniform (first = lower, second = upper).
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct DistributionImpl { public double first; public double second; }

    /// <summary>binomial_distribution: number of trials and success fraction.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct binomial_distribution { public double trials; public double successFraction; }

    /// <summary>cauchy_distribution: location and scale.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct cauchy_distribution { public double location; public double scale; }

    /// <summary>gamma_distribution: shape and scale.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct gamma_distribution { public double shape; public double scale; }

    /// <summary>normal_distribution: mean and standard deviation.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct normal_distribution { public double mean; public double sd; }

    /// <summary>triangular_distribution: lower, mode and upper.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct triangular_distribution { public double lower; public double mode; public double upper; }

    /// <summary>lognormal_distribution: location and scale of the logarithm.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct lognormal_distribution { public double location; public double scale; }

    /// <summary>poisson_distribution: mean.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct poisson_distribution { public double mean; }
}

namespace boost.random
{
    /// <summary>bernoulli_distribution of boost.random: success fraction.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct bernoulli_distribution { public double p; }

    /// <summary>variate_generator of an engine and a bernoulli_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct bernoulli_generator { internal rng_engine_wrapper engine; public bernoulli_distribution dist; }

    /// <summary>binomial_distribution of boost.random: trials and success fraction.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct binomial_distribution { public double trials; public double p; }

    /// <summary>variate_generator of an engine and a binomial_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct binomial_generator { internal rng_engine_wrapper engine; public binomial_distribution dist; }

    /// <summary>cauchy_distribution of boost.random: median and sigma.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct cauchy_distribution { public double median; public double sigma; }

    /// <summary>variate_generator of an engine and a cauchy_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct cauchy_generator { internal rng_engine_wrapper engine; public cauchy_distribution dist; }

    /// <summary>exponential_distribution of boost.random: lambda.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct exponential_distribution { public double lambda; }

    /// <summary>
    /// variate_generator of an engine and a one- or two-parameter distribution: exponential
    /// (first = lambda) or uniform_real (first = min, second = max).
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct VariateGenerator { internal rng_engine_wrapper engine; public double first; public double second; }

    /// <summary>variate_generator of an engine and a gamma_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct gamma_generator { internal rng_engine_wrapper engine; public global::gamma_rng dist; }

    /// <summary>normal_distribution of boost.random: mean and sigma.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct normal_distribution { public double mean; public double sigma; }

    /// <summary>variate_generator of an engine and a normal_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct normal_generator { internal rng_engine_wrapper engine; public normal_distribution dist; }

    /// <summary>triangle_distribution of boost.random: a (lower), b (mode) and c (upper).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct triangle_distribution { public double a; public double b; public double c; }

    /// <summary>variate_generator of an engine and a triangle_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct triangle_generator { internal rng_engine_wrapper engine; public triangle_distribution dist; }

    /// <summary>lognormal_distribution of boost.random: m and s of the logarithm.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct lognormal_distribution { public double m; public double s; }

    /// <summary>variate_generator of an engine and a lognormal_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct lognormal_generator { internal rng_engine_wrapper engine; public lognormal_distribution dist; }

    /// <summary>poisson_distribution of boost.random: mean.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct poisson_distribution { public double mean; }

    /// <summary>variate_generator of an engine and a poisson_distribution.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct poisson_generator { internal rng_engine_wrapper engine; public poisson_distribution dist; }
}

namespace boost
{
    /// <summary>uniform_real_distribution of boost.random: min and max.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct RngDistribution { public double min; public double max; }
}

/// <summary>gamma_distribution of boost.random: alpha (shape) and beta (scale).</summary>
[StructLayout(LayoutKind.Sequential)]
public struct gamma_rng { public double alpha; public double beta; }
