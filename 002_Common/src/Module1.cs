/*
 * Bridges native distribution code and managed objects. Native structures hold 64-bit slots that
 * store GCHandle values, and the helpers here allocate, read, retarget and free those handles so
 * native code can reach logs, random generators, log entries and distribution objects. Alloc and
 * Set calls write a handle into a slot, Get calls cast its target back, and Free calls release it
 * and zero the slot. A slot must therefore be written before it is read, and freeing it twice
 * throws. Domain and evaluation error callbacks format the native message and, depending on the
 * error manager's behavior, log it, throw it or return the supplied value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Common.Distributions;
using Common.Logging;
using Common.Random;

internal static partial class Module1
{
    /// <summary>
    /// Native parameter checks. Each takes the calling function's name, the value to check, a
    /// result pointer and a policy, and its bool is marshalled as a single byte.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe partial bool CheckLocation(sbyte* function, double location, double* result, boost.math.policies.DefaultPolicy* pol);

    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe partial bool CheckScale(sbyte* function, double scale, double* result, boost.math.policies.DefaultPolicy* pol);

    /// <summary>
    /// The Wide forms take a PromotePolicy where the plain forms take a DefaultPolicy; the paired
    /// checks below keep the two families apart.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe partial bool CheckScaleWide(sbyte* function, double scale, double* result, boost.math.policies.PromotePolicy* pol);

    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe partial bool CheckLocationWide(sbyte* function, double location, double* result, boost.math.policies.PromotePolicy* pol);

    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe partial bool CheckLambda(sbyte* function, double lambda, double* result, boost.math.policies.DefaultPolicy* pol);

    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe partial bool CheckLambdaWide(sbyte* function, double lambda, double* result, boost.math.policies.PromotePolicy* pol);

    /// <summary>
    /// Reads the managed handle stored in a native slot
    /// </summary>
    private static unsafe GCHandle HandleAt(void* slot)
    {
        // The slot is always read as 64 bits, whatever the pointer size, which matches the ToInt64
        // store in AllocAt. A zero slot, either never written or cleared by FreeAt, makes
        // GCHandle.FromIntPtr throw InvalidOperationException.
        return GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
    }

    /// <summary>
    /// Frees the managed handle stored in a native slot and clears the slot
    /// </summary>
    private static unsafe void FreeAt(void* slot)
    {
        // Freeing releases the handle so its target can be collected. The slot is then zeroed, so
        // a later read or a second free fails in HandleAt instead of reusing a released handle
        // value.
        GCHandle handle = HandleAt(slot);
        handle.Free();
        *(long*)slot = 0L;
    }

    /// <summary>
    /// Stores a new managed handle to the target in a native slot
    /// </summary>
    private static unsafe void AllocAt(void* slot, object target)
    {
        *(long*)slot = GCHandle.ToIntPtr(GCHandle.Alloc(target)).ToInt64();
    }

    /// <summary>
    /// Replaces the target of the managed handle stored in a native slot
    /// </summary>
    private static unsafe void RetargetAt(void* slot, object target)
    {
        // Retargeting keeps the same handle value in the slot and only changes the object it
        // points to. The slot must already hold a live handle from AllocAt, and nothing new needs
        // freeing afterwards.
        GCHandle handle = HandleAt(slot);
        handle.Target = target;
    }

    /// <summary>
    /// The cast means the log slot is read from the very start of the ErrorManager structure.
    /// SetLog retargets rather than allocates, so that slot must already hold a handle.
    /// </summary>
    internal static unsafe void SetManagerLog(ErrorManager* manager, Log log)
    {
        SetLog((LogRoot*)manager, log);
    }

    /// <summary>
    /// Returns null when the slot's handle targets nothing. LogDomainError and LogEvaluationError
    /// test for that before adding entries.
    /// </summary>
    internal static unsafe Log GetManagerLog(ErrorManager* manager)
    {
        return GetLog((LogRoot*)manager);
    }

    /// <summary>
    /// Resets the manager's last entry to LogEntry.NULL_ENTRY. The Log*Error methods overwrite this
    /// value on each logged error.
    /// </summary>
    internal static unsafe void ClearLastEntry(ErrorManager* manager)
    {
        SetLastEntry(manager, LogEntry.NULL_ENTRY);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsSameReference(object a, object b)
    {
        return object.ReferenceEquals(a, b);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsNullReference(object o)
    {
        // Compares by reference, so an overloaded equality operator on the log type cannot change
        // the answer.
        return IsSameReference(o, null);
    }

    /// <summary>
    /// The engine wrapper is cast so its first 64 bits are read as the generator's handle slot.
    /// Next, Min and Max are forwarded to that managed IRandomNumberGenerator, and the handle is
    /// looked up again on every call.
    /// </summary>
    internal static unsafe double NextRandom(Common.Distributions.detail.rng_engine_wrapper* engine)
    {
        return GetRandomGenerator((RandomGeneratorRoot*)engine).Next();
    }

    internal static unsafe double MinRandom(Common.Distributions.detail.rng_engine_wrapper* engine)
    {
        return GetRandomGenerator((RandomGeneratorRoot*)engine).Min;
    }

    internal static unsafe double MaxRandom(Common.Distributions.detail.rng_engine_wrapper* engine)
    {
        return GetRandomGenerator((RandomGeneratorRoot*)engine).Max;
    }

    /// <summary>
    /// Releases the handle written by SetBernoulli and zeroes the slot.
    /// </summary>
    internal static unsafe void FreeBernoulliHandle(BernoulliRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe IRandomNumberGenerator GetRandomGenerator(RandomGeneratorRoot* a)
    {
        // Throws InvalidCastException if the slot's target is not an IRandomNumberGenerator; a
        // null target casts to null.
        return (IRandomNumberGenerator)HandleAt(a).Target;
    }

    internal static unsafe void FreeRandomGeneratorHandle(RandomGeneratorRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Allocates a second, independent handle to the source's generator object in slot a. Calls
    /// through either slot reach the same object, and each slot must be freed on its own; freeing
    /// one leaves the other's target intact.
    /// </summary>
    internal static unsafe RandomGeneratorRoot* CopyRandomGenerator(RandomGeneratorRoot* a, RandomGeneratorRoot* source)
    {
        AllocAt(a, HandleAt(source).Target);
        return a;
    }

    /// <summary>
    /// Writes a new handle without reading the slot first, so whatever the slot held is
    /// overwritten. Pair it with FreeRandomGeneratorHandle.
    /// </summary>
    internal static unsafe RandomGeneratorRoot* AllocRandomGenerator(RandomGeneratorRoot* a, IRandomNumberGenerator t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe LogEntry GetLogEntry(LogEntryRoot* a)
    {
        return (LogEntry)HandleAt(a).Target;
    }

    /// <summary>
    /// Retargets the handle already stored in the slot instead of allocating, so AllocLogEntry must
    /// have run on this slot first.
    /// </summary>
    internal static unsafe LogEntryRoot* SetLogEntry(LogEntryRoot* a, LogEntry t)
    {
        RetargetAt(a, t);
        return a;
    }

    internal static unsafe void FreeLogEntryHandle(LogEntryRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Gives the slot its first handle. SetLogEntry and GetLogEntry depend on it, and
    /// FreeLogEntryHandle releases it.
    /// </summary>
    internal static unsafe LogEntryRoot* AllocLogEntry(LogEntryRoot* a, LogEntry t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe Log GetLog(LogRoot* a)
    {
        return (Log)HandleAt(a).Target;
    }

    /// <summary>
    /// Like SetLogEntry, this needs a handle already placed by AllocLog. It is also the path
    /// SetManagerLog takes.
    /// </summary>
    internal static unsafe LogRoot* SetLog(LogRoot* a, Log t)
    {
        RetargetAt(a, t);
        return a;
    }

    internal static unsafe void FreeLogHandle(LogRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Allocates the log slot's handle. A null log is allowed, and GetLog then returns null.
    /// </summary>
    internal static unsafe LogRoot* AllocLog(LogRoot* a, Log t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// Releases the handle that SetScalarDistribution wrote.
    /// </summary>
    internal static unsafe void FreeScalarHandle(ScalarDistributionRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe Bernoulli GetBernoulli(BernoulliRoot* a)
    {
        return (Bernoulli)HandleAt(a).Target;
    }

    /// <summary>
    /// Casts to DistributionBase. A slot holding another type throws InvalidCastException.
    /// </summary>
    internal static unsafe DistributionBase GetScalarDistribution(ScalarDistributionRoot* a)
    {
        return (DistributionBase)HandleAt(a).Target;
    }

    /// <summary>
    /// Like every distribution setter here, this allocates a fresh handle and does not retarget.
    /// Each call needs a matching Free call on the same slot.
    /// </summary>
    internal static unsafe BernoulliRoot* SetBernoulli(BernoulliRoot* a, Bernoulli t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe ScalarDistributionRoot* SetScalarDistribution(ScalarDistributionRoot* a, DistributionBase t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The numbered variants all forward to ResolveDomainError with the same arguments, so they
    /// behave identically.
    /// </summary>
    internal static unsafe double DomainErrorHandler(sbyte* function, sbyte* message, double* val)
    {
        return ResolveDomainError(function, message, val);
    }

    internal static unsafe double DomainErrorHandler2(sbyte* function, sbyte* message, double* val)
    {
        return ResolveDomainError(function, message, val);
    }

    internal static unsafe double DomainErrorHandler3(sbyte* function, sbyte* message, double* val)
    {
        return ResolveDomainError(function, message, val);
    }

    internal static unsafe double DomainErrorHandler4(sbyte* function, sbyte* message, double* val)
    {
        return ResolveDomainError(function, message, val);
    }

    internal static unsafe double DomainErrorHandler5(sbyte* function, sbyte* message, double* val)
    {
        return ResolveDomainError(function, message, val);
    }

    /// <summary>
    /// Handles a domain error as the error manager is set up: log it, throw it or pass the value on
    /// </summary>
    internal static unsafe double ResolveDomainError(sbyte* function, sbyte* message, double* val)
    {
        // The behavior is read on every call, so a change to the manager's setting applies to the
        // next error. Log records the error and returns *val, Throw raises an Exception, and any
        // other behavior returns *val with nothing recorded.
        ErrorManager.Behavior behavior = GetBehavior(GetErrorManager());
        if (behavior == ErrorManager.Behavior.Log)
        {
            return LogDomainError(function, message, val);
        }
        if (behavior == ErrorManager.Behavior.Throw)
        {
            // ThrowDomainError never returns; its double return type only lets it appear in this
            // return statement.
            return ThrowDomainError(function, message, val);
        }
        return *val;
    }

    internal static unsafe double LogDomainError(sbyte* function, sbyte* message, double* val)
    {
        // The entry is stored as the manager's last entry before the log is checked, so it is
        // recorded even when no log is attached. Example: message "Scale is %1%" with *val = -2
        // gives an Error-category entry reading "Scale is -2".
        LogEntry entry = new LogEntry(LogCategories.Error, FormatDomainError(function, message, val));
        SetLastEntry(GetErrorManager(), entry);
        Log log = GetManagerLog(GetErrorManager());
        if (!IsNullReference(log))
        {
            log.AddEntry(entry);
        }
        // The caller gets back the same value it passed in.
        return *val;
    }

    internal static unsafe double ThrowDomainError(sbyte* function, sbyte* message, double* val)
    {
        // The thrown Exception carries only the formatted text; the function name is not part of
        // it.
        throw new Exception(FormatDomainError(function, message, val));
    }

    internal static unsafe string FormatDomainError(sbyte* function, sbyte* message, double* val)
    {
        // Only the message and the value are used. The function argument is ignored, so two
        // functions with the same message produce identical text.
        return FormatErrorMessage(message, *val);
    }

    /// <summary>
    /// Puts a readable form of the value in place of %1% in the message
    /// </summary>
    private static unsafe string FormatErrorMessage(sbyte* message, double value)
    {
        // Reads the native message up to its terminating zero byte.
        string text = new string(message);
        string valueText;
        // Non-finite values get words instead of the default ToString output. For example, +∞
        // becomes "positive infinity" and NaN becomes "not a number".
        if (double.IsPositiveInfinity(value))
        {
            valueText = "positive infinity";
        }
        else if (double.IsNegativeInfinity(value))
        {
            valueText = "negative infinity";
        }
        else if (double.IsNaN(value))
        {
            valueText = "not a number";
        }
        else
        {
            // Finite values use the current culture's ToString, so 1.5 can print as "1,5" under a
            // culture that uses a comma as its decimal separator.
            valueText = value.ToString();
        }
        // Every %1% is replaced. A message without %1% comes back unchanged, and the value then
        // does not appear in the text.
        return text.Replace("%1%", valueText);
    }

    /// <summary>
    /// Binomial, like most distributions below, has two slots: one for the concrete object and one
    /// for its base-type object. Each slot is written, read and freed through its own helpers.
    /// </summary>
    internal static unsafe void FreeBinomialHandle(BinomialRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeBinomialBaseHandle(BinomialBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a Binomial.
    /// </summary>
    internal static unsafe Binomial GetBinomial(BinomialRoot* a)
    {
        return (Binomial)HandleAt(a).Target;
    }

    /// <summary>
    /// Reads the base-type slot, cast to DistributionBase2.
    /// </summary>
    internal static unsafe DistributionBase2 GetBinomialBase(BinomialBaseRoot* a)
    {
        return (DistributionBase2)HandleAt(a).Target;
    }

    /// <summary>
    /// Allocates a fresh handle in the concrete slot; FreeBinomialHandle releases it.
    /// </summary>
    internal static unsafe BinomialRoot* SetBinomial(BinomialRoot* a, Binomial t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// Allocates the base slot's handle separately from the concrete one. FreeBinomialBaseHandle
    /// must release it.
    /// </summary>
    internal static unsafe BinomialBaseRoot* SetBinomialBase(BinomialBaseRoot* a, DistributionBase2 t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The six numbered evaluation handlers all forward to ResolveEvaluationError and behave
    /// identically.
    /// </summary>
    internal static unsafe double EvaluationErrorHandler(sbyte* function, sbyte* message, double* val)
    {
        return ResolveEvaluationError(function, message, val);
    }

    internal static unsafe double EvaluationErrorHandler2(sbyte* function, sbyte* message, double* val)
    {
        return ResolveEvaluationError(function, message, val);
    }

    internal static unsafe double EvaluationErrorHandler3(sbyte* function, sbyte* message, double* val)
    {
        return ResolveEvaluationError(function, message, val);
    }

    internal static unsafe double EvaluationErrorHandler4(sbyte* function, sbyte* message, double* val)
    {
        return ResolveEvaluationError(function, message, val);
    }

    internal static unsafe double EvaluationErrorHandler5(sbyte* function, sbyte* message, double* val)
    {
        return ResolveEvaluationError(function, message, val);
    }

    internal static unsafe double EvaluationErrorHandler6(sbyte* function, sbyte* message, double* val)
    {
        return ResolveEvaluationError(function, message, val);
    }

    /// <summary>
    /// Handles an evaluation error as the error manager is set up: log it, throw it or pass the value on
    /// </summary>
    internal static unsafe double ResolveEvaluationError(sbyte* function, sbyte* message, double* val)
    {
        // Makes the same three-way choice as ResolveDomainError. Both formatters end in
        // FormatErrorMessage, so a domain error and an evaluation error with the same message and
        // value give the same text.
        ErrorManager.Behavior behavior = GetBehavior(GetErrorManager());
        if (behavior == ErrorManager.Behavior.Log)
        {
            return LogEvaluationError(function, message, val);
        }
        if (behavior == ErrorManager.Behavior.Throw)
        {
            return ThrowEvaluationError(function, message, val);
        }
        return *val;
    }

    internal static unsafe double LogEvaluationError(sbyte* function, sbyte* message, double* val)
    {
        // Stores the entry as the last entry, then appends it to the log if one is attached. The
        // log is fetched from the manager on each call rather than cached.
        LogEntry entry = new LogEntry(LogCategories.Error, FormatEvaluationError(function, message, val));
        SetLastEntry(GetErrorManager(), entry);
        Log log = GetManagerLog(GetErrorManager());
        if (!IsNullReference(log))
        {
            log.AddEntry(entry);
        }
        return *val;
    }

    internal static unsafe double ThrowEvaluationError(sbyte* function, sbyte* message, double* val)
    {
        // Never returns normally.
        throw new Exception(FormatEvaluationError(function, message, val));
    }

    internal static unsafe string FormatEvaluationError(sbyte* function, sbyte* message, double* val)
    {
        return FormatErrorMessage(message, *val);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckNormalParameters(sbyte* function, double location, double scale, double* result, boost.math.policies.DefaultPolicy* pol)
    {
        // Scale is checked first. The && stops at the first failing check, so for a bad scale the
        // location is never checked and *result holds whatever CheckScale wrote. Both checks share
        // the same result pointer and policy.
        return CheckScale(function, scale, result, pol) && CheckLocation(function, location, result, pol);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckNormalParametersWide(sbyte* function, double location, double scale, double* result, boost.math.policies.PromotePolicy* pol)
    {
        // Same scale-then-location order, using the PromotePolicy checks.
        return CheckScaleWide(function, scale, result, pol) && CheckLocationWide(function, location, result, pol);
    }

    /// <summary>
    /// Cauchy's concrete and base slots are freed separately.
    /// </summary>
    internal static unsafe void FreeCauchyHandle(CauchyRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeCauchyBaseHandle(CauchyBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot holds something other than a Cauchy.
    /// </summary>
    internal static unsafe Cauchy GetCauchy(CauchyRoot* a)
    {
        return (Cauchy)HandleAt(a).Target;
    }

    internal static unsafe DistributionBase3 GetCauchyBase(CauchyBaseRoot* a)
    {
        return (DistributionBase3)HandleAt(a).Target;
    }

    internal static unsafe CauchyRoot* SetCauchy(CauchyRoot* a, Cauchy t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a DistributionBase3 and gets its own handle.
    /// </summary>
    internal static unsafe CauchyBaseRoot* SetCauchyBase(CauchyBaseRoot* a, DistributionBase3 t)
    {
        AllocAt(a, t);
        return a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckLaplaceParameters(sbyte* function, double lambda, double location, double* result, boost.math.policies.DefaultPolicy* pol)
    {
        // Lambda is checked before location, with the same short-circuit, so a failed lambda check
        // leaves location unchecked.
        return CheckLambda(function, lambda, result, pol) && CheckLocation(function, location, result, pol);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckLaplaceParametersWide(sbyte* function, double lambda, double location, double* result, boost.math.policies.PromotePolicy* pol)
    {
        // Same lambda-then-location order, using the PromotePolicy checks.
        return CheckLambdaWide(function, lambda, result, pol) && CheckLocationWide(function, location, result, pol);
    }

    internal static unsafe void FreeExponentialHandle(ExponentialRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeExponentialBaseHandle(ExponentialBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not an Exponential.
    /// </summary>
    internal static unsafe Exponential GetExponential(ExponentialRoot* a)
    {
        return (Exponential)HandleAt(a).Target;
    }

    internal static unsafe DistributionBase4 GetExponentialBase(ExponentialBaseRoot* a)
    {
        return (DistributionBase4)HandleAt(a).Target;
    }

    internal static unsafe ExponentialRoot* SetExponential(ExponentialRoot* a, Exponential t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot gets its own handle, released by FreeExponentialBaseHandle.
    /// </summary>
    internal static unsafe ExponentialBaseRoot* SetExponentialBase(ExponentialBaseRoot* a, DistributionBase4 t)
    {
        AllocAt(a, t);
        return a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckFixedValue(sbyte* function, double fixedVal, double* result, boost.math.policies.DefaultPolicy* pol)
    {
        // Delegates to CheckFixedValueCore with the arguments unchanged; the Wide form does the
        // same with CheckFixedValueWideCore.
        return CheckFixedValueCore(function, fixedVal, result, pol);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckFixedValueWide(sbyte* function, double fixedVal, double* result, boost.math.policies.PromotePolicy* pol)
    {
        return CheckFixedValueWideCore(function, fixedVal, result, pol);
    }

    /// <summary>
    /// Fixed has a single slot, with no base-type counterpart.
    /// </summary>
    internal static unsafe void FreeFixedHandle(FixedRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe Fixed GetFixed(FixedRoot* a)
    {
        return (Fixed)HandleAt(a).Target;
    }

    /// <summary>
    /// Allocates a fresh handle; FreeFixedHandle releases it.
    /// </summary>
    internal static unsafe FixedRoot* SetFixed(FixedRoot* a, Fixed t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe void FreeGammaHandle(GammaRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeGammaBaseHandle(GammaBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a Gamma.
    /// </summary>
    internal static unsafe Gamma GetGamma(GammaRoot* a)
    {
        return (Gamma)HandleAt(a).Target;
    }

    internal static unsafe DistributionBase5 GetGammaBase(GammaBaseRoot* a)
    {
        return (DistributionBase5)HandleAt(a).Target;
    }

    internal static unsafe GammaRoot* SetGamma(GammaRoot* a, Gamma t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a DistributionBase5 and needs its own free.
    /// </summary>
    internal static unsafe GammaBaseRoot* SetGammaBase(GammaBaseRoot* a, DistributionBase5 t)
    {
        AllocAt(a, t);
        return a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckLogisticParameters(sbyte* function, double location, double scale, double* result, boost.math.policies.DefaultPolicy* pol)
    {
        // Logistic uses the same scale-then-location checks as Normal and Gumbel.
        return CheckScale(function, scale, result, pol) && CheckLocation(function, location, result, pol);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckLogisticParametersWide(sbyte* function, double location, double scale, double* result, boost.math.policies.PromotePolicy* pol)
    {
        return CheckScaleWide(function, scale, result, pol) && CheckLocationWide(function, location, result, pol);
    }

    internal static unsafe void FreeLogNormalHandle(LogNormalRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeLogNormalBaseHandle(LogNormalBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a LogNormal.
    /// </summary>
    internal static unsafe LogNormal GetLogNormal(LogNormalRoot* a)
    {
        return (LogNormal)HandleAt(a).Target;
    }

    internal static unsafe LogNormalDistributionBase GetLogNormalBase(LogNormalBaseRoot* a)
    {
        return (LogNormalDistributionBase)HandleAt(a).Target;
    }

    internal static unsafe LogNormalRoot* SetLogNormal(LogNormalRoot* a, LogNormal t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a LogNormalDistributionBase and has its own handle.
    /// </summary>
    internal static unsafe LogNormalBaseRoot* SetLogNormalBase(LogNormalBaseRoot* a, LogNormalDistributionBase t)
    {
        AllocAt(a, t);
        return a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckGumbelParameters(sbyte* function, double location, double scale, double* result, boost.math.policies.DefaultPolicy* pol)
    {
        // Gumbel uses the same scale-then-location order, so an invalid scale hides any location
        // problem.
        return CheckScale(function, scale, result, pol) && CheckLocation(function, location, result, pol);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckGumbelParametersWide(sbyte* function, double location, double scale, double* result, boost.math.policies.PromotePolicy* pol)
    {
        return CheckScaleWide(function, scale, result, pol) && CheckLocationWide(function, location, result, pol);
    }

    internal static unsafe void FreeNormalHandle(NormalRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeNormalBaseHandle(NormalBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a Normal.
    /// </summary>
    internal static unsafe Normal GetNormal(NormalRoot* a)
    {
        return (Normal)HandleAt(a).Target;
    }

    internal static unsafe DistributionBase6 GetNormalBase(NormalBaseRoot* a)
    {
        return (DistributionBase6)HandleAt(a).Target;
    }

    internal static unsafe NormalRoot* SetNormal(NormalRoot* a, Normal t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a DistributionBase6 and is freed by FreeNormalBaseHandle.
    /// </summary>
    internal static unsafe NormalBaseRoot* SetNormalBase(NormalBaseRoot* a, DistributionBase6 t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe void FreePoissonHandle(PoissonRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreePoissonBaseHandle(PoissonBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a Poisson.
    /// </summary>
    internal static unsafe Poisson GetPoisson(PoissonRoot* a)
    {
        return (Poisson)HandleAt(a).Target;
    }

    internal static unsafe PoissonDistributionBase GetPoissonBase(PoissonBaseRoot* a)
    {
        return (PoissonDistributionBase)HandleAt(a).Target;
    }

    internal static unsafe PoissonRoot* SetPoisson(PoissonRoot* a, Poisson t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a PoissonDistributionBase and gets its own handle.
    /// </summary>
    internal static unsafe PoissonBaseRoot* SetPoissonBase(PoissonBaseRoot* a, PoissonDistributionBase t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe void FreeTriangularHandle(TriangularRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeTriangularBaseHandle(TriangularBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a Triangular.
    /// </summary>
    internal static unsafe Triangular GetTriangular(TriangularRoot* a)
    {
        return (Triangular)HandleAt(a).Target;
    }

    internal static unsafe DistributionBase7 GetTriangularBase(TriangularBaseRoot* a)
    {
        return (DistributionBase7)HandleAt(a).Target;
    }

    internal static unsafe TriangularRoot* SetTriangular(TriangularRoot* a, Triangular t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a DistributionBase7 and is released by FreeTriangularBaseHandle.
    /// </summary>
    internal static unsafe TriangularBaseRoot* SetTriangularBase(TriangularBaseRoot* a, DistributionBase7 t)
    {
        AllocAt(a, t);
        return a;
    }

    internal static unsafe void FreeUniformHandle(UniformRoot* a)
    {
        FreeAt(a);
    }

    internal static unsafe void FreeUniformBaseHandle(UniformBaseRoot* a)
    {
        FreeAt(a);
    }

    /// <summary>
    /// Throws InvalidCastException if the slot's target is not a Uniform.
    /// </summary>
    internal static unsafe Uniform GetUniform(UniformRoot* a)
    {
        return (Uniform)HandleAt(a).Target;
    }

    internal static unsafe DistributionBase8 GetUniformBase(UniformBaseRoot* a)
    {
        return (DistributionBase8)HandleAt(a).Target;
    }

    internal static unsafe UniformRoot* SetUniform(UniformRoot* a, Uniform t)
    {
        AllocAt(a, t);
        return a;
    }

    /// <summary>
    /// The base slot takes a DistributionBase8. Like every setter here, it allocates a fresh handle
    /// that needs a matching free.
    /// </summary>
    internal static unsafe UniformBaseRoot* SetUniformBase(UniformBaseRoot* a, DistributionBase8 t)
    {
        AllocAt(a, t);
        return a;
    }
}
