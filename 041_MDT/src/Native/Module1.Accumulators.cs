// Stands in for the boost.accumulators statistics the native performance-reliability model
// gathers (count, sum, mean, variance, extremes, weighted moments and quantiles) and for the
// sorted tables it keeps its histograms in, which can't be had: managed bodies working on the
// plain structs of Native/boost.cs and Native/PRM.cs.
using System;
using NativeLayouts;
using boost.accumulators;
using PRM.Utility;

internal static unsafe partial class Module1
{
    // ---------- feeding the accumulators ----------

    /// <summary>Adds a sample of weight 1.</summary>
    internal static void Sample(FullAccumulator* a, double x)
    {
        SampleWeighted(a, x, 1.0);
    }

    /// <summary>
    /// Adds a sample: count, sum, running mean and second moment (Welford), extremes, the
    /// smallest non-zero value, the stored last value and the weighted moments (West).
    /// </summary>
    internal static void SampleWeighted(FullAccumulator* a, double x, double w)
    {
        a->count++;
        a->sum += x;
        double delta = x - a->mean;
        a->mean += delta / a->count;
        a->m2 += delta * (x - a->mean);
        if (a->count == 1UL || x < a->min) a->min = x;
        if (a->count == 1UL || x > a->max) a->max = x;
        if (x != 0.0 && (a->minNonZero == 0.0 || x < a->minNonZero)) a->minNonZero = x;
        a->value = x;
        if (w > 0.0)
        {
            a->sumOfWeights += w;
            a->weightedSum += w * x;
            double wDelta = x - a->weightedMean;
            a->weightedMean += (w / a->sumOfWeights) * wDelta;
            a->weightedM2 += w * wDelta * (x - a->weightedMean);
        }
    }

    /// <summary>Adds a sample to a statistics set and keeps it for the quantiles.</summary>
    internal static void Push(StatisticsSet* s, double x)
    {
        PushWeighted(s, x, 1.0);
    }

    /// <summary>Adds a weighted sample to a statistics set and keeps it for the quantiles.</summary>
    internal static void PushWeighted(StatisticsSet* s, double x, double w)
    {
        SampleWeighted(&s->acc.full, x, w);
        PushBack(&s->acc.samples, x);
    }

    /// <summary>Adds a sample to a full statistic.</summary>
    internal static void Push(FullStatistics* s, double x)
    {
        SampleWeighted(&s->acc, x, 1.0);
    }

    /// <summary>Adds a sample to a mean accumulator.</summary>
    internal static void Sample(MeanAccumulator* a, double x, double w)
    {
        a->count++;
        a->sum += x;
        a->mean = a->sum / a->count;
        a->sumOfWeights += w;
        a->weightedSum += w * x;
    }

    // ---------- reading the accumulators ----------

    /// <summary>The population variance of the samples (0 for fewer than two).</summary>
    internal static double VarianceOf(FullAccumulator* a)
    {
        return a->count < 2UL ? 0.0 : a->m2 / a->count;
    }

    /// <summary>The population standard deviation of the samples.</summary>
    internal static double SdOf(FullAccumulator* a)
    {
        return Math.Sqrt(VarianceOf(a));
    }

    /// <summary>The weighted variance of the samples (0 with no weight).</summary>
    internal static double WeightedVarianceOf(FullAccumulator* a)
    {
        return a->sumOfWeights <= 0.0 ? 0.0 : a->weightedM2 / a->sumOfWeights;
    }

    /// <summary>The smallest sample, 0 with none.</summary>
    internal static double MinOf(FullAccumulator* a)
    {
        return a->count == 0UL ? 0.0 : a->min;
    }

    /// <summary>The largest sample, 0 with none.</summary>
    internal static double MaxOf(FullAccumulator* a)
    {
        return a->count == 0UL ? 0.0 : a->max;
    }

    /// <summary>
    /// The p-quantile of the kept samples, by linear interpolation between the order
    /// statistics (0 with no samples).
    /// </summary>
    internal static double QuantileOf(StatisticsSet* s, double p)
    {
        NativeBuffer* b = &s->acc.samples;
        long n = b->_Mylast - b->_Myfirst;
        if (n == 0L) return 0.0;
        double[] sorted = new double[n];
        for (long i = 0; i < n; i++) sorted[i] = b->_Myfirst[i];
        Array.Sort(sorted);
        double pos = p * (n - 1);
        long lo = (long)Math.Floor(pos);
        long hi = Math.Min(lo + 1L, n - 1L);
        return sorted[lo] + (pos - lo) * (sorted[hi] - sorted[lo]);
    }

    /// <summary>The mean of a mean accumulator.</summary>
    internal static double MeanOf(MeanAccumulator* a)
    {
        return a->mean;
    }

    /// <summary>The mean of a full accumulator.</summary>
    internal static double FullMeanOf(FullAccumulator* a)
    {
        return a->mean;
    }

    /// <summary>The sample count of a full accumulator.</summary>
    internal static ulong FullCountOf(FullAccumulator* a)
    {
        return a->count;
    }

    /// <summary>The last value a full accumulator took.</summary>
    internal static double FullValueOf(FullAccumulator* a)
    {
        return a->value;
    }

    /// <summary>The slot of the stored value of a full accumulator.</summary>
    internal static boost.accumulators.detail.StoredValue* GetStoredValue(FullAccumulator* a)
    {
        return (boost.accumulators.detail.StoredValue*)&a->value;
    }

    // ---------- destroying and copying ----------

    internal static void DestroyFullAccumulator(FullAccumulator* a)
    {
        *a = default(FullAccumulator);
    }

    internal static void DestroyMeanAccumulator(MeanAccumulator* a)
    {
        *a = default(MeanAccumulator);
    }

    internal static void DestroyCountAccumulator(CountAccumulator* a)
    {
        a->count.cnt = 0L;
    }

    /// <summary>Frees the kept samples of a statistics set and clears it.</summary>
    internal static void DestroyStatisticsAccumulator(StatisticsAccumulator* a)
    {
        TidyNativeBuffer(&a->samples);
        a->full = default(FullAccumulator);
    }

    /// <summary>Makes target a copy of source, with its own copy of the kept samples.</summary>
    internal static void AssignStatisticsSet(StatisticsSet* target, StatisticsSet* source)
    {
        if (target == source) return;
        TidyNativeBuffer(&target->acc.samples);
        target->acc.full = source->acc.full;
        CopyBuffer(&target->acc.samples, &source->acc.samples);
    }

    /// <summary>Copies the generation outage statistics (plain values).</summary>
    internal static void AssignGenerationOutageStats(global::PRM.generation_outage_stats* target, global::PRM.generation_outage_stats* source)
    {
        *target = *source;
    }

    private static void DestroyStatisticsSet2(StatisticsSet* s)
    {
        DestroyStatisticsAccumulator(&s->acc);
    }

    /// <summary>Frees what the statistics of a generator hold (kept samples and tables).</summary>
    internal static void DestroyGeneratorStatistics(global::PRM.GeneratorStatistics* g)
    {
        DestroyStatisticsSet2(&g->unreliable.outage);
        DestroyStatisticsSet2(&g->unreliable.operational);
        DestroyStatisticsSet2(&g->operable.operating);
        DestroyStatisticsSet2(&g->operable.not_operating);
        DestroyStatisticsSet2(&g->capacity.overload);
        DestroyStatisticsSet2(&g->capacity.overload_period);
        DestroyStatisticsSet2(&g->capacity.inter_overload);
        TidyEntryVector(&g->capacity.overload_hist.table);
        DestroyStatisticsSet2(&g->energy);
        DestroyStatisticsSet2(&g->utilization);
        DestroyStatisticsSet2(&g->efficiency);
    }

    // ---------- the parts of a renewable generator's statistics ----------

    private static global::PRM.RenewableGeneratorStatistics* ContainerOf(void* part, long offset)
    {
        return (global::PRM.RenewableGeneratorStatistics*)((byte*)part - offset);
    }

    private static long OffsetOfPartA()
    {
        global::PRM.RenewableGeneratorStatistics s;
        return (byte*)&s.part_a - (byte*)&s;
    }

    private static long OffsetOfPartB()
    {
        global::PRM.RenewableGeneratorStatistics s;
        return (byte*)&s.part_b - (byte*)&s;
    }

    private static long OffsetOfPartC()
    {
        global::PRM.RenewableGeneratorStatistics s;
        return (byte*)&s.part_c - (byte*)&s;
    }

    // Each part reaches its renewable generator's statistics back through its offset in them.
    internal static void* ResolveRenewableStatisticsA1(global::PRM.RenewableStatisticsPartA* a) { return ContainerOf(a, OffsetOfPartA()); }
    internal static void* ResolveRenewableStatisticsA2(global::PRM.RenewableStatisticsPartA* a) { return ContainerOf(a, OffsetOfPartA()); }
    internal static void* ResolveRenewableStatisticsB1(global::PRM.RenewableStatisticsPartB* a) { return ContainerOf(a, OffsetOfPartB()); }
    internal static void* ResolveRenewableStatisticsB2(global::PRM.RenewableStatisticsPartB* a) { return ContainerOf(a, OffsetOfPartB()); }
    internal static void* ResolveRenewableStatisticsC1(global::PRM.RenewableStatisticsPartC* a) { return ContainerOf(a, OffsetOfPartC()); }
    internal static void* ResolveRenewableStatisticsC2(global::PRM.RenewableStatisticsPartC* a) { return ContainerOf(a, OffsetOfPartC()); }

    // ---------- sorted tables (histograms) ----------

    /// <summary>Adds weight to the bin of a real-valued table, inserting the bin in order if new.</summary>
    internal static void AddToTable(HandleVector* v, double bin, double weight)
    {
        long n = v->_Mylast - v->_Myfirst;
        long i = 0;
        while (i < n && v->_Myfirst[i].first < bin) i++;
        if (i < n && v->_Myfirst[i].first == bin)
        {
            v->_Myfirst[i].second += weight;
            return;
        }
        if (v->_Mylast == v->_Myend)
        {
            ulong capacity = n == 0L ? 8UL : (ulong)n * 2UL;
            if (capacity > 1152921504606846975UL) ThrowLengthError();
            NativeHandle* storage = (NativeHandle*)@new(capacity * 16UL);
            for (long k = 0; k < n; k++) storage[k] = v->_Myfirst[k];
            if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
            v->_Myfirst = storage;
            v->_Mylast = storage + n;
            v->_Myend = storage + capacity;
        }
        for (long k = n; k > i; k--) v->_Myfirst[k] = v->_Myfirst[k - 1];
        v->_Myfirst[i].first = bin;
        v->_Myfirst[i].second = weight;
        v->_Mylast++;
    }

    /// <summary>Adds weight to the bin of an integer-keyed table, inserting the bin in order if new.</summary>
    internal static void AddToTable(EntryVector* v, long bin, double weight)
    {
        long n = v->_Mylast - v->_Myfirst;
        long i = 0;
        while (i < n && v->_Myfirst[i].first < bin) i++;
        if (i < n && v->_Myfirst[i].first == bin)
        {
            v->_Myfirst[i].second += weight;
            return;
        }
        if (v->_Mylast == v->_Myend)
        {
            ulong capacity = n == 0L ? 8UL : (ulong)n * 2UL;
            if (capacity > 1152921504606846975UL) ThrowLengthError();
            VectorEntry* storage = (VectorEntry*)@new(capacity * 16UL);
            for (long k = 0; k < n; k++) storage[k] = v->_Myfirst[k];
            if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
            v->_Myfirst = storage;
            v->_Mylast = storage + n;
            v->_Myend = storage + capacity;
        }
        for (long k = n; k > i; k--) v->_Myfirst[k] = v->_Myfirst[k - 1];
        v->_Myfirst[i].first = bin;
        v->_Myfirst[i].second = weight;
        v->_Mylast++;
    }

    /// <summary>
    /// Makes a per-tier vector hold at least count full statistics, the new ones empty, and
    /// returns the one of the given tier.
    /// </summary>
    internal static FullStatistics* TierStatistics(FullStatisticsVector* v, ulong tier)
    {
        ulong size = (ulong)(v->_Mylast - v->_Myfirst);
        if (tier >= size)
        {
            ulong count = tier + 1UL;
            if (count > 177372668838604145UL) ThrowLengthError();
            ulong bytes = count * 104UL;
            FullStatistics* storage = (FullStatistics*)(bytes >= 4096UL ? AllocateAligned(bytes) : @new(bytes));
            for (ulong i = 0; i < count; i++) storage[i] = i < size ? v->_Myfirst[i] : default(FullStatistics);
            if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
            v->_Myfirst = storage;
            v->_Mylast = v->_Myend = storage + count;
        }
        return FullStatisticsAt(v, tier);
    }
}
