// Stands in for the native boost.math / boost.random code behind the C++/CLI wrappers of
// Common.Distributions (Module1's native functions), which can't be had: each function the
// wrappers call gets a managed body that works on the plain unsafe structs of Native/boost.cs.
// Parameter and argument checks, their messages and the error policies follow boost.math; the
// distribution functions and the variates are handed on to MathNet.Numerics.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using boost.math;
using boost.math.policies;
using boost.random;
using Common.Distributions;
using Common.Distributions.detail;
using Common.Logging;
using Common.Random;
using MN = MathNet.Numerics.Distributions;

internal static unsafe partial class Module1
{
    // ---------- memory (operator new / delete) ----------

    internal static void* NativeNew(ulong size)
    {
        // Takes the block from the unmanaged heap without clearing it. A size that does not fit a
        // signed pointer throws an OverflowException from the checked cast instead of wrapping.
        return (void*)Marshal.AllocHGlobal(checked((IntPtr)(long)size));
    }

    /// <summary>Allocates a native copy of the value.</summary>
    internal static T* NativeNew<T>(T value) where T : unmanaged
    {
        // Allocates exactly sizeof(T) bytes and copies the value in; the caller owns the block and
        // frees it with delete.
        T* p = (T*)NativeNew((ulong)sizeof(T));
        *p = value;
        return p;
    }

    /// <summary>A native copy of the object the pointer shows, or null for null.</summary>
    internal static T* NativeCopy<T>(T* source) where T : unmanaged
    {
        // Null gives null, so an absent object stays absent instead of being copied.
        return source == null ? null : NativeNew(*source);
    }

    internal static void delete(void* p, ulong size)
    {
        // The size is not used. Null is a no-op, and any other pointer must come from NativeNew,
        // since it goes back to the same unmanaged heap.
        if (p != null) Marshal.FreeHGlobal((IntPtr)p);
    }

    // ---------- native strings (const char*) ----------

    private static readonly Dictionary<string, IntPtr> s_texts = new Dictionary<string, IntPtr>();

    /// <summary>
    /// A null-terminated 8-bit copy of the text, made once and kept for the life of the process,
    /// as the native code's string literals are.
    /// </summary>
    internal static sbyte* Text(string text)
    {
        // Locked because every thread shares the cache. The same text always gets the same
        // pointer, and a block is made only on the first request for that text.
        lock (s_texts)
        {
            IntPtr p;
            if (!s_texts.TryGetValue(text, out p))
            {
                // Converted with the system ANSI code page, so characters outside it may not keep
                // their form.
                p = Marshal.StringToHGlobalAnsi(text);
                s_texts.Add(text, p);
            }
            // The block stays in the cache and is not freed here, so the pointer remains usable
            // after the lock is left.
            return (sbyte*)p;
        }
    }

    /// <summary>Destroys a 32-byte native string block: frees its buffer and empties it.</summary>
    internal static void ReleaseNativeBlock(std.NativeBlock32* block)
    {
        // The block's first pointer-sized word holds its buffer; a zero there means no buffer, so
        // nothing is freed.
        IntPtr* data = (IntPtr*)block;
        if (*data != IntPtr.Zero) Marshal.FreeHGlobal(*data);
        byte* bytes = (byte*)block;
        // Zeroing every byte leaves an empty block, so a second release finds a zero pointer and
        // frees nothing.
        for (int i = 0; i < sizeof(std.NativeBlock32); i++) bytes[i] = 0;
    }

    /// <summary>Destroys an engine wrapper: releases the handle to its managed generator.</summary>
    internal static void ReleaseEngineWrapper(rng_engine_wrapper* wrapper)
    {
        // The wrapper's first 8 bytes are its handle slot; zero means no generator was attached,
        // and the release is skipped.
        if (*(long*)wrapper != 0L) FreeRandomGeneratorHandle((RandomGeneratorRoot*)wrapper);
    }

    // ---------- the error manager that the error policies report to ----------

    // One manager a thread, so distributions used on several threads do not switch each other's
    // behavior or logs.
    [ThreadStatic] private static IntPtr t_errorManager;

    internal static ErrorManager* GetErrorManager()
    {
        // The field is thread-static, so it is zero on each new thread, and each thread builds its
        // own manager on its first call here.
        if (t_errorManager == IntPtr.Zero)
        {
            // NativeNew does not clear memory, so the struct is reset before its handle slots are
            // filled.
            ErrorManager* m = (ErrorManager*)NativeNew((ulong)sizeof(ErrorManager));
            *m = default(ErrorManager);
            // The slots always hold a handle, so reading them never meets an empty slot: no log
            // at first, and the null entry as the last entry.
            AllocLog(&m->log, null);
            AllocLogEntry(&m->lastEntry, LogEntry.NULL_ENTRY);
            // A new manager starts with the Throw behavior until a scope sets another.
            m->behavior = ErrorManager.Behavior.Throw;
            // Stored only once both slots hold handles, so a later call on this thread never sees
            // a half-built manager.
            t_errorManager = (IntPtr)m;
        }
        return (ErrorManager*)t_errorManager;
    }

    internal static ErrorManager.Behavior GetBehavior(ErrorManager* manager)
    {
        return manager->behavior;
    }

    internal static void SetBehavior(ErrorManager* manager, ErrorManager.Behavior behavior)
    {
        manager->behavior = behavior;
    }

    internal static void SetLastEntry(ErrorManager* manager, LogEntry entry)
    {
        // The entry is written through the manager's lastEntry handle slot.
        SetLogEntry(&manager->lastEntry, entry);
    }

    internal static LogEntry GetLastEntry(ErrorManager* manager)
    {
        return GetLogEntry(&manager->lastEntry);
    }

    /// <summary>
    /// Sets the error manager up for one call into the native functions and puts it back as it
    /// was when disposed.
    /// </summary>
    internal struct ErrorScope : IDisposable
    {
        /// <summary>
        /// The state found when the scope opened; Dispose puts it back.
        /// </summary>
        private readonly ErrorManager.Behavior _oldBehavior;
        private readonly Log _oldLog;
        /// <summary>
        /// Whether the scope installed its own log. When false, the log slot is left untouched on
        /// entry and on Dispose.
        /// </summary>
        private readonly bool _swapLog;

        /// <summary>
        /// Scopes nest: each saves what it finds and restores it, so they must be disposed in
        /// reverse order of creation. For example, a LogErrorsTo scope inside an Errors(Throw)
        /// scope switches to Log and its own log, and its Dispose brings back Throw and the outer
        /// log.
        /// </summary>
        internal ErrorScope(ErrorManager.Behavior behavior, bool swapLog, Log log)
        {
            ErrorManager* m = GetErrorManager();
            _oldBehavior = GetBehavior(m);
            _swapLog = swapLog;
            // The current log is read only when it is about to be replaced.
            _oldLog = swapLog ? GetManagerLog(m) : null;
            SetBehavior(m, behavior);
            if (swapLog) SetManagerLog(m, log);
        }

        public void Dispose()
        {
            // The manager is looked up again on the current thread, so a scope has to be disposed
            // on the thread that created it to restore the right manager.
            ErrorManager* m = GetErrorManager();
            SetBehavior(m, _oldBehavior);
            if (_swapLog) SetManagerLog(m, _oldLog);
        }
    }

    /// <summary>Reports errors of the calls made in the scope as the distribution's behavior says.</summary>
    internal static ErrorScope Errors(IDistribution.ErrorBehavior behavior)
    {
        // The cast keeps the number, so the distribution's behavior values are read as Ignore 0,
        // Log 1 and Throw 2; the log slot is left as it is.
        return new ErrorScope((ErrorManager.Behavior)behavior, false, null);
    }

    /// <summary>Logs errors of the calls made in the scope into the log, without throwing.</summary>
    internal static ErrorScope LogErrorsTo(Log log)
    {
        // Errors are logged rather than thrown, and they go into the given log until the scope is
        // disposed.
        return new ErrorScope(ErrorManager.Behavior.Log, true, log);
    }

    // ---------- parameter checks (boost::math::detail::check_*) ----------

    private static double RaiseDomainError(sbyte* function, string message, double val, DefaultPolicy* pol)
    {
        // The policy pointer only chooses this overload and is not read. The handler's return is
        // what the failing check stores in its result.
        return DomainErrorHandler(function, Text(message), &val);
    }

    private static double RaiseDomainError(sbyte* function, string message, double val, PromotePolicy* pol)
    {
        // The promote policy overload reports through DomainErrorHandler2 instead.
        return DomainErrorHandler2(function, Text(message), &val);
    }

    private static bool IsFinite(double x)
    {
        // NaN and both infinities count as not finite.
        return !double.IsNaN(x) && !double.IsInfinity(x);
    }

    internal static unsafe partial bool CheckLocation(sbyte* function, double location, double* result, DefaultPolicy* pol)
    {
        // Every check here follows one pattern: it returns true when the value passes. Otherwise
        // it stores the domain error handler's value in *result and returns false.
        if (IsFinite(location)) return true;
        *result = RaiseDomainError(function, "Location parameter is %1%, but must be finite!", location, pol);
        return false;
    }

    internal static unsafe partial bool CheckLocationWide(sbyte* function, double location, double* result, PromotePolicy* pol)
    {
        if (IsFinite(location)) return true;
        *result = RaiseDomainError(function, "Location parameter is %1%, but must be finite!", location, pol);
        return false;
    }

    internal static unsafe partial bool CheckScale(sbyte* function, double scale, double* result, DefaultPolicy* pol)
    {
        // Zero and negatives fail. NaN fails because its comparison with 0 is false, and positive
        // infinity fails the finite test.
        if (scale > 0 && IsFinite(scale)) return true;
        *result = RaiseDomainError(function, "Scale parameter is %1%, but must be > 0 !", scale, pol);
        return false;
    }

    internal static unsafe partial bool CheckScaleWide(sbyte* function, double scale, double* result, PromotePolicy* pol)
    {
        if (scale > 0 && IsFinite(scale)) return true;
        *result = RaiseDomainError(function, "Scale parameter is %1%, but must be > 0 !", scale, pol);
        return false;
    }

    internal static unsafe partial bool CheckLambda(sbyte* function, double lambda, double* result, DefaultPolicy* pol)
    {
        // Same rule as the scale check, with its own message.
        if (lambda > 0 && IsFinite(lambda)) return true;
        *result = RaiseDomainError(function, "The scale parameter \"lambda\" must be > 0, but was: %1%.", lambda, pol);
        return false;
    }

    internal static unsafe partial bool CheckLambdaWide(sbyte* function, double lambda, double* result, PromotePolicy* pol)
    {
        if (lambda > 0 && IsFinite(lambda)) return true;
        *result = RaiseDomainError(function, "The scale parameter \"lambda\" must be > 0, but was: %1%.", lambda, pol);
        return false;
    }

    internal static bool CheckFixedValueCore(sbyte* function, double fixedVal, double* result, DefaultPolicy* pol)
    {
        // Any finite value passes, zero and negatives included.
        if (IsFinite(fixedVal)) return true;
        *result = RaiseDomainError(function, "Fixed value is %1%, but must be finite!", fixedVal, pol);
        return false;
    }

    internal static bool CheckFixedValueWideCore(sbyte* function, double fixedVal, double* result, PromotePolicy* pol)
    {
        if (IsFinite(fixedVal)) return true;
        *result = RaiseDomainError(function, "Fixed value is %1%, but must be finite!", fixedVal, pol);
        return false;
    }

    private static bool CheckPositive(sbyte* function, string message, double value, double* result)
    {
        // The default policy is made on the stack only to select the overload of RaiseDomainError.
        if (value > 0 && IsFinite(value)) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, message, value, &pol);
        return false;
    }

    private static bool CheckFinite(sbyte* function, string message, double value, double* result)
    {
        if (IsFinite(value)) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, message, value, &pol);
        return false;
    }

    internal static bool CheckSuccessFraction(sbyte* function, double p, double* result)
    {
        // Both ends, 0 and 1, pass; NaN fails because both comparisons are false.
        if (p >= 0 && p <= 1) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, "Success fraction argument is %1%, but must be >= 0 and <= 1 !", p, &pol);
        return false;
    }

    internal static bool CheckBernoulliParameters(sbyte* function, double p, double* result)
    {
        return CheckSuccessFraction(function, p, result);
    }

    internal static bool CheckTrials(sbyte* function, double trials, double* result)
    {
        // Only the sign and finiteness are tested, so a fractional count such as 2.5 passes.
        if (trials >= 0 && IsFinite(trials)) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, "Number of Trials argument is %1%, but must be >= 0 !", trials, &pol);
        return false;
    }

    internal static bool CheckBinomialParameters(sbyte* function, double trials, double p, double* result)
    {
        // The && stops at the first failure: with trials -1 and p 2, only the trials error is
        // reported and the success fraction is not checked.
        return CheckTrials(function, trials, result) && CheckSuccessFraction(function, p, result);
    }

    internal static bool CheckCauchyParameters(sbyte* function, double location, double scale, double* result)
    {
        DefaultPolicy pol;
        // Scale is checked before location, so when both are bad only the scale error is reported.
        return CheckScale(function, scale, result, &pol) && CheckLocation(function, location, result, &pol);
    }

    internal static bool CheckExponentialParameters(sbyte* function, double lambda, double* result)
    {
        DefaultPolicy pol;
        return CheckLambda(function, lambda, result, &pol);
    }

    internal static bool CheckGammaShape(sbyte* function, double shape, double* result)
    {
        return CheckPositive(function, "Shape parameter is %1%, but must be > 0 !", shape, result);
    }

    internal static bool CheckGammaParameters(sbyte* function, double shape, double scale, double* result)
    {
        DefaultPolicy pol;
        // Shape before scale, stopping at the first failure.
        return CheckGammaShape(function, shape, result) && CheckScale(function, scale, result, &pol);
    }

    internal static bool CheckNormalParameters(sbyte* function, double mean, double sd, double* result)
    {
        DefaultPolicy pol;
        // Goes through the policy overload of CheckNormalParameters with a default policy made on
        // the stack.
        return CheckNormalParameters(function, mean, sd, result, &pol);
    }

    internal static bool CheckLogNormalParameters(sbyte* function, double location, double scale, double* result)
    {
        DefaultPolicy pol;
        return CheckScale(function, scale, result, &pol) && CheckLocation(function, location, result, &pol);
    }

    internal static bool CheckPoissonParameters(sbyte* function, double mean, double* result)
    {
        // The mean must be positive and finite; a mean of 0 fails.
        return CheckPositive(function, "Mean argument is %1%, but must be > 0 !", mean, result);
    }

    internal static bool CheckLower(sbyte* function, double lower, double* result)
    {
        // Any finite bound passes; the order of the bounds is checked separately.
        return CheckFinite(function, "Lower parameter is %1%, but must be finite!", lower, result);
    }

    internal static bool CheckMode(sbyte* function, double mode, double* result)
    {
        return CheckFinite(function, "Mode parameter is %1%, but must be finite!", mode, result);
    }

    internal static bool CheckUpper(sbyte* function, double upper, double* result)
    {
        return CheckFinite(function, "Upper parameter is %1%, but must be finite!", upper, result);
    }

    // The order checks pass values that are not finite: the checks of the values themselves
    // report those.
    internal static bool CheckLowerBelowUpper(sbyte* function, double lower, double upper, double* result)
    {
        // Strict order: lower 2 and upper 2 fail. A non-finite value passes here because its own
        // finite check reports it, so a NaN lower gives one error, not two.
        if (!IsFinite(lower) || !IsFinite(upper) || lower < upper) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, "lower parameter is %1%, but must be less than upper!", lower, &pol);
        return false;
    }

    internal static bool CheckModeAboveLower(sbyte* function, double lower, double mode, double* result)
    {
        // A mode equal to lower passes; only a mode below lower fails.
        if (!IsFinite(lower) || !IsFinite(mode) || mode >= lower) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, "mode parameter is %1%, but must be >= than lower!", mode, &pol);
        return false;
    }

    internal static bool CheckModeBelowUpper(sbyte* function, double mode, double upper, double* result)
    {
        // A mode equal to upper passes.
        if (!IsFinite(mode) || !IsFinite(upper) || mode <= upper) return true;
        DefaultPolicy pol;
        *result = RaiseDomainError(function, "mode parameter is %1%, but must be <= than upper!", mode, &pol);
        return false;
    }

    internal static bool CheckUniformParameters(sbyte* function, double lower, double upper, double* result)
    {
        // Stops at the first failing check, so at most one error is reported per call.
        return CheckLower(function, lower, result) && CheckUpper(function, upper, result)
               && CheckLowerBelowUpper(function, lower, upper, result);
    }

    internal static bool CheckTriangularParameters(sbyte* function, double lower, double mode, double upper, double* result)
    {
        // Same order as Triangular.CheckDistribution, but this method stops at the first failure
        // while that one runs all six checks.
        return CheckLower(function, lower, result) && CheckMode(function, mode, result) && CheckUpper(function, upper, result)
               && CheckLowerBelowUpper(function, lower, upper, result)
               && CheckModeAboveLower(function, lower, mode, result)
               && CheckModeBelowUpper(function, mode, upper, result);
    }

    // ---------- distribution objects (constructors check their parameters) ----------

    private static sbyte* Constructor(string name)
    {
        // For "triangular_distribution" this gives
        // boost::math::triangular_distribution<double>::triangular_distribution, cached by Text.
        return Text("boost::math::" + name + "<double>::" + name);
    }

    internal static DistributionImpl* NewBernoulli(double p)
    {
        // The check's return value and r are not used, and the object is built whatever the check
        // returns. Whether a bad parameter stops construction depends only on what the domain
        // error handler does under the current behavior.
        double r;
        CheckBernoulliParameters(Constructor("bernoulli_distribution"), p, &r);
        // Bernoulli keeps p in first of the shared DistributionImpl layout, where
        // GetSuccessFraction and BernoulliMath read it back.
        return NativeNew(new DistributionImpl { first = p });
    }

    internal static boost.math.binomial_distribution* NewBinomial(double trials, double p)
    {
        double r;
        CheckBinomialParameters(Constructor("binomial_distribution"), trials, p, &r);
        return NativeNew(new boost.math.binomial_distribution { trials = trials, successFraction = p });
    }

    internal static boost.math.cauchy_distribution* NewCauchy(double location, double scale)
    {
        double r;
        CheckCauchyParameters(Constructor("cauchy_distribution"), location, scale, &r);
        return NativeNew(new boost.math.cauchy_distribution { location = location, scale = scale });
    }

    internal static DistributionImpl* NewExponential(double lambda)
    {
        double r;
        CheckExponentialParameters(Constructor("exponential_distribution"), lambda, &r);
        // Exponential uses the same layout with lambda in first. A DistributionImpl must therefore
        // be read only by the accessors of the distribution that made it.
        return NativeNew(new DistributionImpl { first = lambda });
    }

    internal static gamma_distribution* NewGamma(double shape, double scale)
    {
        double r;
        CheckGammaParameters(Constructor("gamma_distribution"), shape, scale, &r);
        return NativeNew(new gamma_distribution { shape = shape, scale = scale });
    }

    internal static boost.math.normal_distribution* NewNormal(double mean, double sd)
    {
        double r;
        CheckNormalParameters(Constructor("normal_distribution"), mean, sd, &r);
        return NativeNew(new boost.math.normal_distribution { mean = mean, sd = sd });
    }

    internal static boost.math.lognormal_distribution* NewLogNormal(double location, double scale)
    {
        double r;
        CheckLogNormalParameters(Constructor("lognormal_distribution"), location, scale, &r);
        return NativeNew(new boost.math.lognormal_distribution { location = location, scale = scale });
    }

    internal static boost.math.poisson_distribution* NewPoisson(double mean)
    {
        double r;
        CheckPoissonParameters(Constructor("poisson_distribution"), mean, &r);
        return NativeNew(new boost.math.poisson_distribution { mean = mean });
    }

    internal static triangular_distribution* NewTriangular(double lower, double mode, double upper)
    {
        double r;
        CheckTriangularParameters(Constructor("triangular_distribution"), lower, mode, upper, &r);
        // The fields hold the values as given; nothing is sorted or adjusted.
        return NativeNew(new triangular_distribution { lower = lower, mode = mode, upper = upper });
    }

    internal static DistributionImpl* NewUniform(double lower, double upper)
    {
        double r;
        CheckUniformParameters(Constructor("uniform_distribution"), lower, upper, &r);
        // Lower goes in first and upper in second, which is where GetUniformLower, GetUniformUpper
        // and UniformMath read them.
        return NativeNew(new DistributionImpl { first = lower, second = upper });
    }

    // ---------- parameter accessors ----------

    internal static double GetSuccessFraction(DistributionImpl* d) { return d->first; }
    /// <summary>
    /// Plain field reads. Each expects a pointer made by the matching New function, since the
    /// layouts differ between distributions.
    /// </summary>
    internal static double SuccessFractionOf(boost.math.binomial_distribution* d) { return d->successFraction; }
    internal static double TrialsOf(boost.math.binomial_distribution* d) { return d->trials; }
    internal static double CauchyLocation(boost.math.cauchy_distribution* d) { return d->location; }
    internal static double CauchyScale(boost.math.cauchy_distribution* d) { return d->scale; }
    internal static double ExponentialLambda(DistributionImpl* d) { return d->first; }
    internal static double ShapeOf(gamma_distribution* d) { return d->shape; }
    internal static double ScaleOf(gamma_distribution* d) { return d->scale; }
    internal static double NormalMean(boost.math.normal_distribution* d) { return d->mean; }
    internal static double NormalStandardDeviation(boost.math.normal_distribution* d) { return d->sd; }
    internal static double LogNormalLocation(boost.math.lognormal_distribution* d) { return d->location; }
    internal static double LogNormalScale(boost.math.lognormal_distribution* d) { return d->scale; }
    internal static double PoissonMean(boost.math.poisson_distribution* d) { return d->mean; }
    internal static double TriangularLower(triangular_distribution* d) { return d->lower; }
    internal static double TriangularMode(triangular_distribution* d) { return d->mode; }
    internal static double TriangularUpper(triangular_distribution* d) { return d->upper; }
    internal static double GetUniformLower(DistributionImpl* d) { return d->first; }
    internal static double GetUniformUpper(DistributionImpl* d) { return d->second; }

    // ---------- the free functions of each distribution (pdf, cdf, quantile, moments) ----------

    internal static BoostMath BernoulliMath(DistributionImpl* d, IDistribution.ErrorBehavior behavior)
    {
        // The parameters are copied into locals, so the returned object keeps them whatever later
        // happens to the native object. The distribution is discrete with support 0 to 1, and any
        // k other than 0 or 1 gets density 0.
        double p = d->first;
        return new BoostMath("bernoulli_distribution", behavior, (fn, r) => CheckBernoulliParameters(fn, p, r), true, 0, 1)
        {
            Density = k => k == 0 || k == 1 ? MN.Bernoulli.PMF(p, (int)k) : 0.0,
            Distribution = x => MN.Bernoulli.CDF(p, x),
            MeanOf = () => p,
            VarianceOf = () => p * (1 - p),
            ModeOf = () => p <= 0.5 ? 0 : 1,
            SkewnessOf = () => (1 - 2 * p) / Math.Sqrt(p * (1 - p)),
            KurtosisExcessOf = () => (1 - 6 * p * (1 - p)) / (p * (1 - p)),
            RangeOf = () => new Common.Util.Pair<double, double>(0, 1)
        };
    }

    internal static BoostMath BinomialMath(boost.math.binomial_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        // MathNet takes the number of trials as an int, so n is cut to its whole part for the
        // density and the cdf.
        double n = d->trials, p = d->successFraction;
        int trials = (int)n;
        // The mode is floor((n + 1)p), capped at n. With n 10 and p 0.3 this gives floor(3.3) = 3,
        // while p 1 gives 11, which is capped to 10.
        return new BoostMath("binomial_distribution", behavior, (fn, r) => CheckBinomialParameters(fn, n, p, r), true, 0, n)
        {
            Density = k => k >= 0 && k <= trials ? MN.Binomial.PMF(p, trials, (int)k) : 0.0,
            Distribution = x => MN.Binomial.CDF(p, trials, x),
            MeanOf = () => n * p,
            VarianceOf = () => n * p * (1 - p),
            ModeOf = () => Math.Floor((n + 1) * p) > n ? n : Math.Floor((n + 1) * p),
            SkewnessOf = () => (1 - 2 * p) / Math.Sqrt(n * p * (1 - p)),
            KurtosisExcessOf = () => (1 - 6 * p * (1 - p)) / (n * p * (1 - p)),
            RangeOf = () => new Common.Util.Pair<double, double>(0, n)
        };
    }

    internal static BoostMath CauchyMath(boost.math.cauchy_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        double loc = d->location, scale = d->scale;
        // No mean, variance, skewness or kurtosis delegate is set, so those calls report an
        // undefined moment. The support spans ±double.MaxValue.
        return new BoostMath("cauchy_distribution", behavior, (fn, r) => CheckCauchyParameters(fn, loc, scale, r), false, -double.MaxValue, double.MaxValue)
        {
            Density = x => MN.Cauchy.PDF(loc, scale, x),
            Distribution = x => MN.Cauchy.CDF(loc, scale, x),
            Inverse = p => MN.Cauchy.InvCDF(loc, scale, p),
            MedianOf = () => loc,
            ModeOf = () => loc
        };
    }

    internal static BoostMath ExponentialMath(DistributionImpl* d, IDistribution.ErrorBehavior behavior)
    {
        double lambda = d->first;
        // A negative x gives density and cdf 0 without calling MathNet. The median is ln 2 /
        // lambda, so lambda 2 gives about 0.3466.
        return new BoostMath("exponential_distribution", behavior, (fn, r) => CheckExponentialParameters(fn, lambda, r), false, 0, double.MaxValue)
        {
            Density = x => x < 0 ? 0.0 : MN.Exponential.PDF(lambda, x),
            Distribution = x => x < 0 ? 0.0 : MN.Exponential.CDF(lambda, x),
            Inverse = p => MN.Exponential.InvCDF(lambda, p),
            MeanOf = () => 1 / lambda,
            VarianceOf = () => 1 / (lambda * lambda),
            MedianOf = () => Math.Log(2) / lambda,
            ModeOf = () => 0,
            SkewnessOf = () => 2,
            KurtosisExcessOf = () => 6
        };
    }

    internal static BoostMath GammaMath(gamma_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        double shape = d->shape, scale = d->scale;
        // MathNet's gamma takes a rate, so the scale is passed as 1 / scale. Shape 2 and scale 3
        // give mean 6, variance 18 and mode 3.
        return new BoostMath("gamma_distribution", behavior, (fn, r) => CheckGammaParameters(fn, shape, scale, r), false, 0, double.MaxValue)
        {
            Density = x => x < 0 ? 0.0 : MN.Gamma.PDF(shape, 1 / scale, x),
            Distribution = x => x <= 0 ? 0.0 : MN.Gamma.CDF(shape, 1 / scale, x),
            Inverse = p => MN.Gamma.InvCDF(shape, 1 / scale, p),
            MeanOf = () => shape * scale,
            VarianceOf = () => shape * scale * scale,
            // Below a shape of 1 the density has no peak: the mode is then undefined.
            ModeOf = shape >= 1 ? (Func<double>)(() => (shape - 1) * scale) : null,
            SkewnessOf = () => 2 / Math.Sqrt(shape),
            KurtosisExcessOf = () => 6 / shape
        };
    }

    internal static BoostMath NormalMath(boost.math.normal_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        double mean = d->mean, sd = d->sd;
        // Every moment is set, so no call on this object reaches Undefined.
        return new BoostMath("normal_distribution", behavior, (fn, r) => CheckNormalParameters(fn, mean, sd, r), false, -double.MaxValue, double.MaxValue)
        {
            Density = x => MN.Normal.PDF(mean, sd, x),
            Distribution = x => MN.Normal.CDF(mean, sd, x),
            Inverse = p => MN.Normal.InvCDF(mean, sd, p),
            MeanOf = () => mean,
            VarianceOf = () => sd * sd,
            MedianOf = () => mean,
            ModeOf = () => mean,
            SkewnessOf = () => 0,
            KurtosisExcessOf = () => 0
        };
    }

    internal static BoostMath LogNormalMath(boost.math.lognormal_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        double mu = d->location, sigma = d->scale;
        // Sigma squared is computed once for all the moments. With mu 0 and sigma 1, the mean is
        // e^0.5 (about 1.6487), the median 1 and the mode e^-1 (about 0.3679).
        double s2 = sigma * sigma;
        return new BoostMath("lognormal_distribution", behavior, (fn, r) => CheckLogNormalParameters(fn, mu, sigma, r), false, 0, double.MaxValue)
        {
            Density = x => x <= 0 ? 0.0 : MN.LogNormal.PDF(mu, sigma, x),
            Distribution = x => x <= 0 ? 0.0 : MN.LogNormal.CDF(mu, sigma, x),
            Inverse = p => MN.LogNormal.InvCDF(mu, sigma, p),
            MeanOf = () => Math.Exp(mu + s2 / 2),
            VarianceOf = () => (Math.Exp(s2) - 1) * Math.Exp(2 * mu + s2),
            MedianOf = () => Math.Exp(mu),
            ModeOf = () => Math.Exp(mu - s2),
            SkewnessOf = () => (Math.Exp(s2) + 2) * Math.Sqrt(Math.Exp(s2) - 1),
            KurtosisExcessOf = () => Math.Exp(4 * s2) + 2 * Math.Exp(3 * s2) + 3 * Math.Exp(2 * s2) - 6
        };
    }

    internal static BoostMath PoissonMath(boost.math.poisson_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        double mean = d->mean;
        // The density cuts k to an int, so 2.7 is read as 2, and gives 0 above int.MaxValue. The
        // mode is floor(mean), so a mean of 3.7 gives 3.
        return new BoostMath("poisson_distribution", behavior, (fn, r) => CheckPoissonParameters(fn, mean, r), true, 0, double.MaxValue)
        {
            Density = k => k >= 0 && k <= int.MaxValue ? MN.Poisson.PMF(mean, (int)k) : 0.0,
            Distribution = x => x < 0 ? 0.0 : MN.Poisson.CDF(mean, x),
            MeanOf = () => mean,
            VarianceOf = () => mean,
            ModeOf = () => Math.Floor(mean),
            SkewnessOf = () => 1 / Math.Sqrt(mean),
            KurtosisExcessOf = () => 1 / mean
        };
    }

    internal static BoostMath TriangularMath(triangular_distribution* d, IDistribution.ErrorBehavior behavior)
    {
        // a, c and b are lower, mode and upper; MathNet takes lower, upper, mode, so b comes
        // before c in its calls. With a 0, c 1 and b 4, the mean is 5/3 and the variance (0 + 16 +
        // 1 - 0 - 0 - 4) / 18 = 13/18, about 0.722.
        double a = d->lower, c = d->mode, b = d->upper;
        return new BoostMath("triangular_distribution", behavior, (fn, r) => CheckTriangularParameters(fn, a, c, b, r), false, a, b)
        {
            Density = x => x < a || x > b ? 0.0 : MN.Triangular.PDF(a, b, c, x),
            Distribution = x => x <= a ? 0.0 : x >= b ? 1.0 : MN.Triangular.CDF(a, b, c, x),
            Inverse = p => MN.Triangular.InvCDF(a, b, c, p),
            MeanOf = () => (a + b + c) / 3,
            VarianceOf = () => (a * a + b * b + c * c - a * b - a * c - b * c) / 18,
            ModeOf = () => c,
            SkewnessOf = () => Math.Sqrt(2) * (a + b - 2 * c) * (2 * a - b - c) * (a - 2 * b + c)
                               / (5 * Math.Pow(a * a + b * b + c * c - a * b - a * c - b * c, 1.5)),
            KurtosisExcessOf = () => -0.6,
            RangeOf = () => new Common.Util.Pair<double, double>(-double.MaxValue, double.MaxValue)
        };
    }

    internal static BoostMath UniformMath(DistributionImpl* d, IDistribution.ErrorBehavior behavior)
    {
        double lower = d->first, upper = d->second;
        // Everything is computed here without MathNet. Lower 2 and upper 6 give density 0.25,
        // cdf(3) = 0.25, inverse(0.5) = 4 and variance 16/12, about 1.333.
        return new BoostMath("uniform_distribution", behavior, (fn, r) => CheckUniformParameters(fn, lower, upper, r), false, lower, upper)
        {
            Density = x => x < lower || x > upper ? 0.0 : 1 / (upper - lower),
            Distribution = x => x <= lower ? 0.0 : x >= upper ? 1.0 : (x - lower) / (upper - lower),
            Inverse = p => lower + p * (upper - lower),
            MeanOf = () => (lower + upper) / 2,
            VarianceOf = () => (upper - lower) * (upper - lower) / 12,
            MedianOf = () => (lower + upper) / 2,
            ModeOf = () => lower,
            SkewnessOf = () => 0,
            KurtosisExcessOf = () => -1.2,
            RangeOf = () => new Common.Util.Pair<double, double>(-double.MaxValue, double.MaxValue)
        };
    }

    // ---------- boost.random: distributions, engines and variate generators ----------

    /// <summary>
    /// The engine seen as a System.Random, so the samplers draw their uniform deviates from it:
    /// each draw is the engine's next value scaled from [Min, Max] to [0, 1).
    /// </summary>
    private sealed class EngineRandom : System.Random
    {
        /// <summary>
        /// Raw pointer to the engine wrapper; the wrapper must outlive this object.
        /// </summary>
        private readonly rng_engine_wrapper* _engine;

        /// <summary>
        /// The seed given to the base is not used by the overridden draws, since they all take
        /// their values from Sample.
        /// </summary>
        internal EngineRandom(rng_engine_wrapper* engine) : base(0) { _engine = engine; }

        protected override double Sample()
        {
            // The engine's bounds are read on each draw, and its next value is mapped onto [0, 1]:
            // min 0, max 100 and value 25 give 0.25.
            double min = MinRandom(_engine), max = MaxRandom(_engine);
            double u = (NextRandom(_engine) - min) / (max - min);
            // A value at max would give exactly 1, so it becomes the largest double below 1. A NaN
            // or infinity, as from equal bounds, also fails u < 1.0 and is replaced the same way.
            if (!(u < 1.0)) u = 1.0 - 1.0 / (1L << 53);
            // A value below min would give a negative u, which is clamped to 0.
            return u < 0.0 ? 0.0 : u;
        }

        public override double NextDouble() { return Sample(); }

        /// <summary>
        /// Since Sample stays below 1, the result lies in [0, int.MaxValue).
        /// </summary>
        public override int Next() { return (int)(Sample() * int.MaxValue); }

        /// <summary>
        /// Truncates: maxValue 10 and a sample of 0.73 give 7.
        /// </summary>
        public override int Next(int maxValue) { return (int)(Sample() * maxValue); }

        /// <summary>
        /// The width is taken as a long, so a range such as int.MinValue to int.MaxValue does not
        /// overflow.
        /// </summary>
        public override int Next(int minValue, int maxValue) { return minValue + (int)(Sample() * ((long)maxValue - minValue)); }

        public override void NextBytes(byte[] buffer)
        {
            // One draw per byte; the product stays below 256, so the cast gives 0 to 255.
            for (int i = 0; i < buffer.Length; i++) buffer[i] = (byte)(Sample() * 256);
        }
    }

    /// <summary>
    /// A new adapter for each draw call. It holds only the pointer, so all state stays in the
    /// engine.
    /// </summary>
    private static System.Random Engine(rng_engine_wrapper* engine) { return new EngineRandom(engine); }

    /// <summary>Points an engine wrapper at the managed generator.</summary>
    private static void Attach(rng_engine_wrapper* engine, IRandomNumberGenerator gen)
    {
        // The wrapper's storage is used as a handle slot of the RandomGeneratorRoot layout, the
        // same slot that ReleaseEngineWrapper later reads.
        AllocRandomGenerator((RandomGeneratorRoot*)engine, gen);
    }

    /// <summary>The scalar deleting destructor of a variate generator: releases its engine, frees it when asked.</summary>
    private static void* DeleteGenerator(void* generator, rng_engine_wrapper* engine, uint flags)
    {
        // The engine handle is released first. Bit 0 of flags then decides whether the generator's
        // own block is freed: flags 1 destroys and frees, flags 0 only destroys.
        ReleaseEngineWrapper(engine);
        if ((flags & 1u) != 0) delete(generator, 0);
        // The pointer is returned either way; after a free it must not be used.
        return generator;
    }

    // bernoulli
    internal static bernoulli_distribution* NewBernoulliRng(double p) { return NativeNew(new bernoulli_distribution { p = p }); }

    internal static bernoulli_generator* NewBernoulliGenerator(bernoulli_distribution* dist, IRandomNumberGenerator gen)
    {
        // The generator takes a copy of the distribution's fields, so the caller keeps owning dist
        // and later changes to it do not reach this generator.
        bernoulli_generator* g = NativeNew(new bernoulli_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static bool InvokeVariateGenerator(bernoulli_generator* g)
    {
        // MathNet returns 0 or 1, and 1 becomes true.
        return MN.Bernoulli.Sample(Engine(&g->engine), g->dist.p) == 1;
    }

    internal static void* DeleteBernoulliGenerator(bernoulli_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // binomial
    internal static boost.random.binomial_distribution* NewBinomialRng(double trials, double p) { return NativeNew(new boost.random.binomial_distribution { trials = trials, p = p }); }

    internal static binomial_generator* NewBinomialGenerator(boost.random.binomial_distribution* dist, IRandomNumberGenerator gen)
    {
        binomial_generator* g = NativeNew(new binomial_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double SampleVariate(binomial_generator* g)
    {
        // The trial count is cut to an int for MathNet.
        return MN.Binomial.Sample(Engine(&g->engine), g->dist.p, (int)g->dist.trials);
    }

    internal static void* DeleteBinomialGenerator(binomial_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // cauchy
    internal static boost.random.cauchy_distribution* NewCauchyRng(double median, double sigma) { return NativeNew(new boost.random.cauchy_distribution { median = median, sigma = sigma }); }

    internal static cauchy_generator* NewCauchyGenerator(boost.random.cauchy_distribution* dist, IRandomNumberGenerator gen)
    {
        cauchy_generator* g = NativeNew(new cauchy_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double NextVariate(cauchy_generator* g)
    {
        return MN.Cauchy.Sample(Engine(&g->engine), g->dist.median, g->dist.sigma);
    }

    internal static void* DeleteCauchyGenerator(cauchy_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // exponential
    internal static exponential_distribution* NewExponentialRng(double lambda) { return NativeNew(new exponential_distribution { lambda = lambda }); }

    internal static boost.random.VariateGenerator* NewExponentialGenerator(exponential_distribution* dist, IRandomNumberGenerator gen)
    {
        // The exponential generator keeps lambda in first of the shared VariateGenerator layout,
        // while the uniform one keeps its bounds in first and second. The function that reads a
        // generator (NextVariate or GenerateVariate) must therefore match the New function that
        // made it.
        boost.random.VariateGenerator* g = NativeNew(new boost.random.VariateGenerator { first = dist->lambda });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double NextVariate(boost.random.VariateGenerator* g)
    {
        return MN.Exponential.Sample(Engine(&g->engine), g->first);
    }

    internal static void* DeleteExponentialGenerator(boost.random.VariateGenerator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // gamma
    internal static gamma_rng* NewGammaRng(double alpha, double beta) { return NativeNew(new gamma_rng { alpha = alpha, beta = beta }); }

    internal static gamma_generator* NewGammaGenerator(gamma_rng* dist, IRandomNumberGenerator gen)
    {
        gamma_generator* g = NativeNew(new gamma_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double SampleVariate(gamma_generator* g)
    {
        // Beta is a scale here and is passed to MathNet as the rate 1 / beta.
        return MN.Gamma.Sample(Engine(&g->engine), g->dist.alpha, 1 / g->dist.beta);
    }

    internal static void* DeleteGammaGenerator(gamma_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // normal
    internal static boost.random.normal_distribution* NewNormalRng(double mean, double sigma) { return NativeNew(new boost.random.normal_distribution { mean = mean, sigma = sigma }); }

    internal static normal_generator* NewNormalGenerator(boost.random.normal_distribution* dist, IRandomNumberGenerator gen)
    {
        normal_generator* g = NativeNew(new normal_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double NextVariate(normal_generator* g)
    {
        return MN.Normal.Sample(Engine(&g->engine), g->dist.mean, g->dist.sigma);
    }

    internal static void* DeleteNormalGenerator(normal_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // lognormal
    internal static boost.random.lognormal_distribution* NewLogNormalRng(double m, double s) { return NativeNew(new boost.random.lognormal_distribution { m = m, s = s }); }

    internal static lognormal_generator* NewLogNormalGenerator(boost.random.lognormal_distribution* dist, IRandomNumberGenerator gen)
    {
        lognormal_generator* g = NativeNew(new lognormal_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double NextVariate(lognormal_generator* g)
    {
        return MN.LogNormal.Sample(Engine(&g->engine), g->dist.m, g->dist.s);
    }

    internal static void* DeleteLogNormalGenerator(lognormal_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // poisson
    internal static boost.random.poisson_distribution* NewPoissonRng(double mean) { return NativeNew(new boost.random.poisson_distribution { mean = mean }); }

    internal static poisson_generator* NewPoissonGenerator(boost.random.poisson_distribution* dist, IRandomNumberGenerator gen)
    {
        poisson_generator* g = NativeNew(new poisson_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double NextVariate(poisson_generator* g)
    {
        return MN.Poisson.Sample(Engine(&g->engine), g->dist.mean);
    }

    internal static void* DeletePoissonGenerator(poisson_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // triangle
    internal static triangle_distribution* NewTriangularRng(double a, double b, double c) { return NativeNew(new triangle_distribution { a = a, b = b, c = c }); }

    internal static triangle_generator* NewTriangularGenerator(triangle_distribution* dist, IRandomNumberGenerator gen)
    {
        triangle_generator* g = NativeNew(new triangle_generator { dist = *dist });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double NextVariate(triangle_generator* g)
    {
        // NewTriangularRng stores its arguments as a, b, c in that order, and
        // Triangular.RandomDistribution passes lower, mode, upper. So b is the mode and c the
        // upper bound, and since MathNet wants lower, upper, mode, the call passes a, c, b.
        return MN.Triangular.Sample(Engine(&g->engine), g->dist.a, g->dist.c, g->dist.b);
    }

    internal static void* DeleteTriangularGenerator(triangle_generator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }

    // uniform_real
    internal static boost.RngDistribution* NewUniformRng(double min, double max) { return NativeNew(new boost.RngDistribution { min = min, max = max }); }

    internal static boost.random.VariateGenerator* NewUniformGenerator(boost.RngDistribution* dist, IRandomNumberGenerator gen)
    {
        boost.random.VariateGenerator* g = NativeNew(new boost.random.VariateGenerator { first = dist->min, second = dist->max });
        Attach(&g->engine, gen);
        return g;
    }

    internal static double GenerateVariate(boost.random.VariateGenerator* g)
    {
        // First and second are the bounds copied from the sampler when the generator was made.
        return MN.ContinuousUniform.Sample(Engine(&g->engine), g->first, g->second);
    }

    internal static void* DeleteUniformGenerator(boost.random.VariateGenerator* g, uint flags) { return DeleteGenerator(g, &g->engine, flags); }
}

/// <summary>
/// The boost.math free functions (pdf, cdf, quantile, moments, support) of one distribution. Every
/// function first checks the distribution's parameters, then its argument, reporting a failed
/// check to the error manager with the distribution's error behavior, as the native policies do.
/// </summary>
internal sealed unsafe class BoostMath
{
    /// <summary>
    /// Checks the distribution's parameters under the given function name; on failure it writes the
    /// reported value to result and returns false.
    /// </summary>
    internal delegate bool ParameterCheck(sbyte* function, double* result);

    private readonly string _name;
    private readonly IDistribution.ErrorBehavior _behavior;
    private readonly ParameterCheck _check;
    /// <summary>
    /// Discrete distributions get their quantile from a search over whole values instead of from
    /// Inverse.
    /// </summary>
    private readonly bool _discrete;
    /// <summary>
    /// The support bounds, which also limit that search.
    /// </summary>
    private readonly double _lower, _upper;

    /// <summary>
    /// Set by the factory functions. A null moment delegate makes that moment undefined, and a null
    /// MedianOf falls back to the 0.5 quantile. Inverse is needed only when the distribution is not
    /// discrete.
    /// </summary>
    internal Func<double, double> Density, Distribution, Inverse;
    internal Func<double> MeanOf, VarianceOf, MedianOf, ModeOf, SkewnessOf, KurtosisExcessOf;
    internal Func<Common.Util.Pair<double, double>> RangeOf;

    internal BoostMath(string name, IDistribution.ErrorBehavior behavior, ParameterCheck check, bool discrete, double lower, double upper)
    {
        _name = name;
        _behavior = behavior;
        _check = check;
        _discrete = discrete;
        _lower = lower;
        _upper = upper;
    }

    private sbyte* Function(string what, string args)
    {
        // For pdf of the normal distribution this gives boost::math::pdf(const
        // normal_distribution<double>&, double), cached by Text.
        return Module1.Text("boost::math::" + what + "(const " + _name + "<double>&" + args + ")");
    }

    private delegate bool ArgCheck(sbyte* function, double* result);

    /// <summary>Runs one function: parameter check, then argument check, then the evaluation.</summary>
    private double Call(string what, string args, ArgCheck argCheck, Func<double> eval)
    {
        // The whole call runs under the distribution's error behavior, so a failing check and an
        // undefined moment are reported the same way.
        using (Module1.Errors(_behavior))
        {
            sbyte* fn = Function(what, args);
            double result = double.NaN;
            // Parameters are checked before the argument. With bad parameters the argument is not
            // checked, and the handler's value for that first failure is returned.
            if (!_check(fn, &result)) return result;
            if (argCheck != null && !argCheck(fn, &result)) return result;
            // The evaluation runs only when both checks pass.
            return eval();
        }
    }

    /// <summary>
    /// Always returns false, so a check can be written as test || Raise(...).
    /// </summary>
    private static bool Raise(sbyte* function, string message, double value, double* result)
    {
        *result = Module1.DomainErrorHandler(function, Module1.Text(message), &value);
        return false;
    }

    private static ArgCheck Variate(double x)
    {
        // Only NaN fails; infinities pass, and each public function handles them itself before
        // calling the delegates.
        return (fn, r) => !double.IsNaN(x) || Raise(fn, "Random variate x is %1%, but must be finite!", x, r);
    }

    private static ArgCheck Probability(double p)
    {
        // NaN and anything outside [0, 1] fail.
        return (fn, r) => (p >= 0 && p <= 1) || Raise(fn, "Probability argument is %1%, but must be >= 0 and <= 1 !", p, r);
    }

    private double Undefined(string what)
    {
        // The moment has no value for these parameters: boost reports it as a domain error.
        double result = double.NaN;
        // The reported value is NaN, and the function name has no argument list, as for the other
        // moments.
        Raise(Function(what, ""), "The " + what + " of the " + _name + " is undefined.", double.NaN, &result);
        return result;
    }

    public double Pdf(double x)
    {
        // At ±infinity the density is 0 without calling Density.
        return Call("pdf", ", double", Variate(x), () => double.IsInfinity(x) ? 0.0 : Density(x));
    }

    public double Cdf(double x)
    {
        // Infinite arguments give 0 or 1 directly.
        return Call("cdf", ", double", Variate(x),
                    () => double.IsNegativeInfinity(x) ? 0.0 : double.IsPositiveInfinity(x) ? 1.0 : Distribution(x));
    }

    public double CdfC(double x)
    {
        // The complement is 1 - cdf, with the infinite ends reversed: -infinity gives 1 and
        // +infinity gives 0.
        return Call("cdf", "complement, double", Variate(x),
                    () => double.IsNegativeInfinity(x) ? 1.0 : double.IsPositiveInfinity(x) ? 0.0 : 1.0 - Distribution(x));
    }

    public double Quantile(double p)
    {
        return Call("quantile", ", double", Probability(p), () => InverseOf(p));
    }

    public double QuantileC(double q)
    {
        // The complement of q is the (1 - q) quantile, so q 0.1 gives the 0.9 quantile.
        return Call("quantile", "complement, double", Probability(q), () => InverseOf(1.0 - q));
    }

    public double Hazard(double x)
    {
        return Call("hazard", ", double", Variate(x), () =>
        {
            // Survival is 1 at -infinity and 0 at +infinity; otherwise it is 1 - cdf.
            double survival = double.IsInfinity(x) ? (x < 0 ? 1.0 : 0.0) : 1.0 - Distribution(x);
            double density = double.IsInfinity(x) ? 0.0 : Density(x);
            // Zero density gives 0 even where survival is 0 too, so 0/0 never occurs.
            if (density == 0) return 0.0;
            // The test keeps the quotient from overflowing. When density / survival would pass
            // double.MaxValue, for example a positive density with survival 0, the result is
            // capped at double.MaxValue.
            return density <= survival * double.MaxValue ? density / survival : double.MaxValue;
        });
    }

    public double Chf(double x)
    {
        // Minus the log of survival: survival 0 gives +infinity and survival 1 gives 0.
        return Call("chf", ", double", Variate(x), () => -Math.Log(double.IsInfinity(x) ? (x < 0 ? 1.0 : 0.0) : 1.0 - Distribution(x)));
    }

    /// <summary>
    /// A null delegate reaches Undefined inside the same scope, so that moment's domain error
    /// follows the distribution's behavior.
    /// </summary>
    public double Mean() { return Call("mean", "", null, () => MeanOf != null ? MeanOf() : Undefined("mean")); }

    public double Variance() { return Call("variance", "", null, () => VarianceOf != null ? VarianceOf() : Undefined("variance")); }

    public double StandardDeviation()
    {
        // The square root of the variance; undefined whenever the variance is.
        return Call("standard_deviation", "", null, () => VarianceOf != null ? Math.Sqrt(VarianceOf()) : Undefined("standard_deviation"));
    }

    /// <summary>
    /// Without MedianOf the median is the 0.5 quantile; for binomial n 10 and p 0.5 the search in
    /// InverseOf gives 5.
    /// </summary>
    public double Median() { return Call("median", "", null, () => MedianOf != null ? MedianOf() : InverseOf(0.5)); }

    public double Mode() { return Call("mode", "", null, () => ModeOf != null ? ModeOf() : Undefined("mode")); }

    public double Skewness() { return Call("skewness", "", null, () => SkewnessOf != null ? SkewnessOf() : Undefined("skewness")); }

    public double KurtosisExcess()
    {
        return Call("kurtosis_excess", "", null, () => KurtosisExcessOf != null ? KurtosisExcessOf() : Undefined("kurtosis_excess"));
    }

    public double Kurtosis()
    {
        // Kurtosis is the excess plus 3, so the uniform's -1.2 gives 1.8.
        return Call("kurtosis", "", null, () => KurtosisExcessOf != null ? KurtosisExcessOf() + 3 : Undefined("kurtosis"));
    }

    public Common.Util.Pair<double, double> Support()
    {
        // The bounds given at construction, returned without any check.
        return new Common.Util.Pair<double, double>(_lower, _upper);
    }

    public Common.Util.Pair<double, double> Range()
    {
        // Without RangeOf the range starts at 0 when the support does, otherwise at
        // -double.MaxValue, and always ends at double.MaxValue.
        return RangeOf != null ? RangeOf() : new Common.Util.Pair<double, double>(_lower == 0 ? 0 : -double.MaxValue, double.MaxValue);
    }

    /// <summary>
    /// The quantile: the inverse of the cdf, or for a discrete distribution the smallest whole
    /// value whose cdf reaches p.
    /// </summary>
    private double InverseOf(double p)
    {
        // Continuous distributions use their Inverse directly.
        if (!_discrete) return Inverse(p);
        // A p of 0 or below gives the lower bound.
        if (p <= 0) return _lower;
        // hi starts at 1 or the lower bound, whichever is larger, and doubles (capped at upper)
        // until the cdf at hi reaches p. If upper is reached first, upper is returned.
        double hi = Math.Max(1.0, _lower);
        while (Distribution(hi) < p)
        {
            if (hi >= _upper) return _upper;
            hi = Math.Min(_upper, hi * 2);
        }
        // The search starts at the lower bound, which is itself the answer when its cdf already
        // reaches p. For Bernoulli with p 0.3, cdf(0) is 0.7, so every quantile above 0 up to 0.7
        // is 0.
        double lo = _lower;
        // Distribution(lo - 1) < p <= Distribution(hi): halve until the two meet.
        if (Distribution(lo) >= p) return lo;
        // Example: binomial n 10, p 0.5 and quantile 0.5. hi grows 1, 2, 4, 8, then lo and hi go
        // from 0 and 8 to 4 and 8, 4 and 6, and 4 and 5, where the loop stops.
        while (hi - lo > 1)
        {
            // Floor keeps mid a whole number, so only whole values are tested.
            double mid = Math.Floor((lo + hi) / 2);
            if (Distribution(mid) >= p) hi = mid; else lo = mid;
        }
        // hi is the smallest whole value whose cdf reaches p: 5 in the example above.
        return hi;
    }
}
