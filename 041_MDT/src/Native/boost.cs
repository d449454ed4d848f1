// Stands in for the boost objects (accumulators, parameter packs, fusion lists, containers,
// multi-index and serialization helpers) that the native performance-reliability model builds
// its statistics from, which can't be had: each is a plain unsafe struct holding what the boost
// object holds; Module1 (Native/Module1.Native.cs) does the work the boost code did.
using System.Runtime.InteropServices;

namespace boost.accumulators
{
    /// <summary>The argument an accumulator ignores.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct dont_care { }

    /// <summary>The base of every accumulator (no data).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct accumulator_base { }

    /// <summary>
    /// The full accumulator set of one statistic (104 bytes): count, sum, running mean and
    /// second moment, extremes, the last stored value, the weighted sums and moments, and the
    /// smallest non-zero sample.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 104)]
    internal struct FullAccumulator
    {
        public ulong count;
        public double sum;
        public double mean;
        public double m2;
        public double min;
        public double max;
        public double value;
        public double sumOfWeights;
        public double weightedSum;
        public double weightedMean;
        public double weightedM2;
        public double minNonZero;
        public double maxDuration;
    }

    /// <summary>The mean accumulator set (40 bytes): count, sum, mean and the weighted sums.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 40)]
    internal struct MeanAccumulator
    {
        public ulong count;
        public double sum;
        public double mean;
        public double sumOfWeights;
        public double weightedSum;
    }

    /// <summary>The count accumulator set.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct CountAccumulator { public impl.count_impl count; }

    /// <summary>The basic accumulator set: count, sum and extremes.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct BasicAccumulator { public ulong count; public double sum; public double min; public double max; }

    /// <summary>
    /// The statistics accumulator set: the full set plus the samples it keeps for its quantiles.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct StatisticsAccumulator { public FullAccumulator full; public NativeLayouts.NativeBuffer samples; }

    /// <summary>The extractor of the mean.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct MeanExtractor { }

    /// <summary>The extractor of the count.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct CountExtractor { }

    /// <summary>The extractor of the last value.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct ValueExtractor { }

    /// <summary>The extractor of the stored value.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct StoredValueExtractor { }
}

namespace boost.accumulators.impl
{
    /// <summary>count_impl: the number of samples.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct count_impl { public long cnt; }
}

namespace boost.accumulators.detail
{
    /// <summary>The stored value of an accumulator set.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct StoredValue { public double value; }

    /// <summary>The wrapper of an accumulator inside a set (no data of its own).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct AccumulatorWrapperA { }

    /// <inheritdoc cref="AccumulatorWrapperA"/>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct AccumulatorWrapperB { }

    /// <inheritdoc cref="AccumulatorWrapperA"/>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct AccumulatorWrapperC { }

    /// <summary>An argument pack bound to an accumulator set: the pointer to its tagged argument.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct ArgumentPackHolderA { public long args; }

    /// <inheritdoc cref="ArgumentPackHolderA"/>
    [StructLayout(LayoutKind.Sequential)]
    internal struct ArgumentPackHolderB { public long args; }
}

namespace boost.parameter
{
    /// <summary>The keyword that binds an accumulator argument.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct KeywordTag { }
}

namespace boost.parameter.aux
{
    /// <summary>A tagged argument: the pointer to the count accumulator it binds.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct TaggedArgumentA { public long value; }

    /// <summary>A tagged argument: the pointer to the basic accumulator it binds.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct TaggedArgumentB { public long value; }

    /// <summary>A tagged argument: the pointer to the statistics accumulator it binds.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct TaggedArgumentC { public long value; }

    /// <summary>The tag of a defaulted template argument.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct use_default_tag { }
}

namespace boost.fusion
{
    /// <summary>The empty fusion list.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct nil_ { }

    /// <summary>The iterator of the empty fusion list.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct nil_iterator { }

    /// <summary>A fusion list cell holding only empty elements.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct FusionCons { }
}

namespace boost.container
{
    /// <summary>The options of a flat container (no data).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct ContainerOptions { }

    /// <summary>A tag of a flat container (no data).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct ContainerTagA { }

    /// <inheritdoc cref="ContainerTagA"/>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct ContainerTagB { }

    /// <inheritdoc cref="ContainerTagA"/>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct ContainerTagC { }

    /// <inheritdoc cref="ContainerTagA"/>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct ContainerTagD { }
}

namespace boost.multi_index.detail
{
    /// <summary>A scope guard: its flag says whether it was dismissed.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct scope_guard_impl_base { public sbyte dismissed_; }

    /// <summary>The helper that stands for an unbounded end of a range.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct unbounded_helper { }
}

namespace boost.serialization
{
    /// <summary>The version number of a serialized class.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct version_type { public int t; }

    /// <summary>The element count of a serialized collection.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct collection_size_type { public long t; }
}
