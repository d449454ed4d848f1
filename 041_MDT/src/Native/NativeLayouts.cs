// Stands in for the native memory layouts of the performance-reliability model (the C++ PRM
// library) and of the C++ standard library pieces it uses, which can't be had: each is a plain
// unsafe struct holding what the native object holds, built, read and freed by Module1
// (Native/Module1.Native.cs). Sizes follow the native objects where the wrappers rely on them
// (a vector is three pointers, a list node 128 bytes, a site handle 16 bytes).
using System.Runtime.InteropServices;

namespace NativeLayouts
{
    // ---------- std::exception_ptr and the container/iterator bases of the standard library ----------

    /// <summary>std::exception_ptr: its first slot holds a handle to the captured exception.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct exception_ptr { public long _Data1; public long _Data2; }

    /// <summary>The container base of a release build: it tracks no iterators.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct _Container_base0 { }

    /// <summary>The iterator base of a release build.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct _Iterator_base0 { }

    /// <summary>The checked iterator base: the proxy of its container and the next iterator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct _Iterator_base12 { public long _Myproxy; public long _Mynextiter; }

    /// <summary>The allocator a release build hands the container proxy.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct _Fake_allocator { }

    /// <summary>The container proxy of a release build.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct _Fake_proxy_ptr_impl { }

    /// <summary>The proxy base of a container (no iterator tracking).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 8)]
    public struct ContainerProxyBase { public long _Myproxy; }

    /// <summary>A container that owns its proxy through its base.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct ContainerProxyOwner { public ContainerProxyBase Base; }

    /// <summary>The base of an iterator that owns its container link.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 8)]
    public struct IteratorOwnerBase { public long _Mycont; }

    /// <summary>An iterator owning its container link through its base.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct IteratorOwner { public IteratorOwnerBase Base; }

    // ---------- std::basic_string storage ----------

    /// <summary>
    /// The storage of a wide string: a 16-byte buffer that holds short text in place or the
    /// pointer to a longer buffer, the length and the capacity.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 32)]
    public unsafe struct CharStorage { public fixed char _Buf[8]; public ulong _Mysize; public ulong _Myres; }

    /// <summary>The storage of a narrow string (as CharStorage, with 16 narrow chars in place).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 32)]
    public unsafe struct SByteStorage { public fixed sbyte _Buf[16]; public ulong _Mysize; public ulong _Myres; }

    /// <summary>The value part of a wide string (its storage and sizes).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct SizeHolder { public CharStorage _Bx; }

    /// <summary>The value part of a narrow string.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct SizeHolderAlt { public SByteStorage _Bx; }

    /// <summary>A wide string: its allocator and value pair.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct ValueBuffer { public SizeHolder _Myval2; }

    /// <summary>A narrow string: its allocator and value pair.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BufferHandle { public SizeHolderAlt _Myval2; }

    /// <summary>A unique pointer to a wide-character buffer.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct PointerWrapper
    {
        public PointerWrapperBase Base;

        /// <summary>The pointer slot of the wrapper.</summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct PointerWrapperBase { public long _Ptr; }
    }

    /// <summary>A unique pointer to a narrow-character buffer.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct PointerWrapperAlt
    {
        public PointerWrapperAltBase Base;

        /// <summary>The pointer slot of the wrapper.</summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct PointerWrapperAltBase { public long _Ptr; }
    }

    /// <summary>The tag that selects the fixed-value constructor of a statistic.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct FixedTag { }

    // ---------- std::vector and its element types ----------

    /// <summary>std::vector&lt;double&gt;: first, last and end of its storage.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeBuffer { public double* _Myfirst; public double* _Mylast; public double* _Myend; }

    /// <summary>The value part of a vector of doubles (the same three pointers).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeCursor { public double* _Myfirst; public double* _Mylast; public double* _Myend; }

    /// <summary>The storage of a vector of doubles.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct DoubleVectorStorage { public double* _Myfirst; public double* _Mylast; public double* _Myend; }

    /// <summary>An iterator into a vector of doubles.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct DoubleCursor { public double* _Ptr; }

    /// <summary>std::vector of vectors of doubles.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct BufferVector { public NativeBuffer* _Myfirst; public NativeBuffer* _Mylast; public NativeBuffer* _Myend; }

    /// <summary>The storage of a vector of vectors of doubles.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct BufferVectorStorage { public NativeBuffer* _Myfirst; public NativeBuffer* _Mylast; public NativeBuffer* _Myend; }

    /// <summary>A unique pointer owning a vector of vectors of doubles.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct BufferVectorHolder { public BufferVector* _Ptr; }

    /// <summary>The allocator of a vector of vectors of doubles.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct BufferAllocator { }

    /// <summary>One entry of a real-valued sorted table: its key and value.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct NativeHandle { public double first; public double second; }

    /// <summary>std::vector of real-valued table entries.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct HandleVector { public NativeHandle* _Myfirst; public NativeHandle* _Mylast; public NativeHandle* _Myend; }

    /// <summary>The storage of a vector of real-valued table entries.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct HandleVectorStorage { public NativeHandle* _Myfirst; public NativeHandle* _Mylast; public NativeHandle* _Myend; }

    /// <summary>A unique pointer owning a vector of real-valued table entries.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct HandleVectorHolder { public HandleVector* _Ptr; }

    /// <summary>The allocator of a vector of real-valued table entries.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct HandleAllocator { }

    /// <summary>One entry of an integer-keyed sorted table: its key and value.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct VectorEntry { public long first; public double second; }

    /// <summary>std::vector of integer-keyed table entries.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct EntryVector { public VectorEntry* _Myfirst; public VectorEntry* _Mylast; public VectorEntry* _Myend; }

    /// <summary>The storage of a vector of integer-keyed table entries.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct EntryVectorStorage { public VectorEntry* _Myfirst; public VectorEntry* _Mylast; public VectorEntry* _Myend; }

    /// <summary>The allocator of a vector of integer-keyed table entries.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct EntryAllocator { }

    /// <summary>The key ordering of an integer-keyed table.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct EntryComparer { }

    /// <summary>std::vector of full statistics (104 bytes each).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct FullStatisticsVector { internal global::PRM.Utility.FullStatistics* _Myfirst; internal global::PRM.Utility.FullStatistics* _Mylast; internal global::PRM.Utility.FullStatistics* _Myend; }

    /// <summary>The storage of a vector of full statistics.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct FullStatisticsStorage { internal global::PRM.Utility.FullStatistics* _Myfirst; internal global::PRM.Utility.FullStatistics* _Mylast; internal global::PRM.Utility.FullStatistics* _Myend; }

    /// <summary>The allocator of a vector of full statistics.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct FullStatisticsAllocator { }

    /// <summary>std::vector of mean statistics (40 bytes each).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct MeanStatisticsVector { internal global::PRM.Utility.MeanStatistics* _Myfirst; internal global::PRM.Utility.MeanStatistics* _Mylast; internal global::PRM.Utility.MeanStatistics* _Myend; }

    /// <summary>The storage of a vector of mean statistics.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct MeanStatisticsStorage { internal global::PRM.Utility.MeanStatistics* _Myfirst; internal global::PRM.Utility.MeanStatistics* _Mylast; internal global::PRM.Utility.MeanStatistics* _Myend; }

    /// <summary>The allocator of a vector of mean statistics.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct MeanStatisticsAllocator { }

    // ---------- std::list ----------

    /// <summary>The value a list node carries (a period record of 112 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Size = 112)]
    public struct NodeValue { public double start; public double end; public double value; public long tag; }

    /// <summary>A list node of 128 bytes: next, previous, then the value.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 128)]
    public unsafe struct ListNode { public ListNode* _Next; public ListNode* _Prev; public NodeValue _Myval; }

    /// <summary>std::list: its head node (a sentinel) and its size.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NodeList { public ListNode* _Myhead; public ulong _Mysize; }

    /// <summary>The storage of a list (the same head and size).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NodeListStorage { public ListNode* _Myhead; public ulong _Mysize; }

    /// <summary>A list whose iterators are tracked.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct TrackedList { public NodeList _List; }

    /// <summary>The list an iterator belongs to.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct WideBlock17 { public NodeList _List; }

    /// <summary>The allocator of list nodes.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct NodeAllocator { }

    /// <summary>A list iterator: the node it stands on.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NarrowBlock02 { public ListNode* _Ptr; }

    /// <summary>A slot holding a node pointer (a bucket of a hashed list).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NarrowBlock37 { public ListNode* _Ptr; }

    /// <summary>The storage of the node-pointer slots.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NodePointerStorage { public NarrowBlock37* _Myfirst; public NarrowBlock37* _Mylast; public NarrowBlock37* _Myend; }

    /// <summary>The allocator of node-pointer slots.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    public struct NodePointerAllocator { }

    // ---------- objects of the PRM library that hold a managed object ----------

    /// <summary>
    /// The native side of a model part: the shared handle (object and count block) of the
    /// engine object that stands for the part. An empty handle means no part is mapped.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeSiteStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a microgrid (its grid).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeGridStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a bus or node.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeBusStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a line.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeLineStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a switch.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeSwitchStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a transformer.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeTransformerStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a power path.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativePathStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a battery.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeBatteryStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of an uninterruptible power supply.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeUpsStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of an inverter.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeInverterStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a load section.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeLoadSectionStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a thermal load.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeThermalLoadStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a diesel generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeDieselGeneratorStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a diesel tank.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeDieselTankStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a natural gas generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeNaturalGasGeneratorStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a solar generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeSolarGeneratorStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a wind generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeWindGeneratorStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native side of a hydro generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeHydroGeneratorStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native unreliable part of a component: the failure modes it runs.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeUnreliableStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    /// <summary>The native random source (an engine object reached through a shared handle).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public unsafe struct NativeRngStruct { internal long _Ptr; internal global::PRM.SharedBlock* _Rep; }

    // ---------- 64-byte objects of the PRM library (controllers, strategies, records) ----------

    /// <summary>A 64-byte native record: the handle slot of its managed object, then its data.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout008Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout010Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout027Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout033Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout048Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout049Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout058Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout060Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout074Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout082Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout085Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout086Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout096Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout103Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout104Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct Layout133Size64 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord007 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord017 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord021 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord024 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord039 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord046 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord052 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord055 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord058 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord103 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord105 { public long Slot; }
    /// <inheritdoc cref="Layout008Size64"/>
    [StructLayout(LayoutKind.Sequential, Size = 64)] public struct NativeRecord117 { public long Slot; }
}
