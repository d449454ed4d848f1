// Stands in for the native code behind the C++/CLI wrappers of MDT.PRM (Module1's native
// functions: operator new and delete, the standard-library containers, the shared handles of
// the model parts and the boost accumulators), which can't be had: each function the wrappers
// call gets a managed body that works on the plain unsafe structs of Native/NativeLayouts.cs,
// Native/boost.cs and Native/PRM.cs.
using System;
using System.Runtime.InteropServices;
using NativeLayouts;
using boost.accumulators;

internal static unsafe partial class Module1
{
    // ---------- memory (operator new / delete) ----------

    /// <summary>operator new: a native block of the size asked for.</summary>
    internal static void* @new(ulong size)
    {
        return (void*)Marshal.AllocHGlobal(checked((IntPtr)(long)(size == 0UL ? 1UL : size)));
    }

    /// <summary>Sized operator delete: frees a block from @new (null is ignored).</summary>
    internal static void delete(void* p, ulong size)
    {
        if (p != null) Marshal.FreeHGlobal((IntPtr)p);
    }

    /// <summary>operator new[] of a byte buffer.</summary>
    internal static void* AllocateArray(ulong size)
    {
        return @new(size);
    }

    /// <summary>operator delete[] of a byte buffer (null is ignored).</summary>
    internal static void DeleteArray(sbyte* p)
    {
        if (p != null) Marshal.FreeHGlobal((IntPtr)p);
    }

    /// <summary>
    /// The allocation of a block of 4096 bytes or more. The native allocator over-aligns such
    /// blocks; the global heap already aligns every block to 16 bytes, so the block comes from
    /// the same heap that delete returns it to.
    /// </summary>
    internal static void* AllocateLargeBlock(ulong size)
    {
        return @new(size);
    }

    /// <summary>The aligned allocation of a container's storage of 4096 bytes or more.</summary>
    internal static void* AllocateAligned(ulong size)
    {
        return AllocateLargeBlock(size);
    }

    /// <summary>std::_Xlength_error: a container was asked to grow past its largest size.</summary>
    internal static void ThrowLengthError()
    {
        throw new InvalidOperationException("vector too long");
    }

    /// <summary>std::bad_array_new_length: an array size whose byte count does not fit.</summary>
    internal static void ThrowArrayLengthError()
    {
        throw new OutOfMemoryException("bad array new length");
    }

    /// <summary>The index of the highest set bit of a non-zero value (0 for 0).</summary>
    internal static uint HighestBitIndex(ulong value)
    {
        uint index = 0;
        while ((value >>= 1) != 0UL) index++;
        return index;
    }

    // ---------- std::exception_ptr ----------

    /// <summary>Releases the exception an exception_ptr holds and empties it.</summary>
    internal static void __ExceptionPtrDestroy(exception_ptr* ptr)
    {
        if (ptr->_Data1 != 0L) GCHandle.FromIntPtr((IntPtr)ptr->_Data1).Free();
        ptr->_Data1 = 0L;
        ptr->_Data2 = 0L;
    }

    /// <summary>Makes ptr hold the exception that rhs holds (its own handle to it).</summary>
    internal static void __ExceptionPtrCopy(exception_ptr* ptr, exception_ptr* rhs)
    {
        if (ptr == rhs) return;
        object held = rhs->_Data1 == 0L ? null : GCHandle.FromIntPtr((IntPtr)rhs->_Data1).Target;
        __ExceptionPtrDestroy(ptr);
        if (held != null) ptr->_Data1 = (long)GCHandle.ToIntPtr(GCHandle.Alloc(held));
    }

    // ---------- managed handle slots (gcroot) ----------

    /// <summary>Stores a handle of the object in a slot (zero for null).</summary>
    internal static long AllocSlot(object target)
    {
        return target == null ? 0L : (long)GCHandle.ToIntPtr(GCHandle.Alloc(target));
    }

    /// <summary>The object a slot holds (null for an empty slot).</summary>
    internal static object SlotTarget(long slot)
    {
        return slot == 0L ? null : GCHandle.FromIntPtr((IntPtr)slot).Target;
    }

    /// <summary>Frees the handle a slot holds and empties it.</summary>
    internal static void FreeSlot(long* slot)
    {
        if (*slot != 0L) GCHandle.FromIntPtr((IntPtr)(*slot)).Free();
        *slot = 0L;
    }

    /// <summary>The gcroot destructor of a custom distribution: releases the distribution.</summary>
    internal static void DestroyGcroot(gcroot* root)
    {
        FreeSlot(&root->handle);
    }

    /// <summary>
    /// Destroys a 64-byte native record: releases the managed object its first slot holds and
    /// clears the record.
    /// </summary>
    private static void DestructRecord64(void* record)
    {
        FreeSlot((long*)record);
        ClearBytes(record, 64);
    }

    private static void ClearBytes(void* p, int count)
    {
        byte* b = (byte*)p;
        for (int i = 0; i < count; i++) b[i] = 0;
    }

    internal static void DestructLayout008Size64(Layout008Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout010Size64(Layout010Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout027Size64(Layout027Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout033Size64(Layout033Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout048Size64(Layout048Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout049Size64(Layout049Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout058Size64(Layout058Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout060Size64(Layout060Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout074Size64(Layout074Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout082Size64(Layout082Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout085Size64(Layout085Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout086Size64(Layout086Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout096Size64(Layout096Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout103Size64(Layout103Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout104Size64(Layout104Size64* a) { DestructRecord64(a); }
    internal static void DestructLayout133Size64(Layout133Size64* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord007(NativeRecord007* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord017(NativeRecord017* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord021(NativeRecord021* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord024(NativeRecord024* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord039(NativeRecord039* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord046(NativeRecord046* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord052(NativeRecord052* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord055(NativeRecord055* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord058(NativeRecord058* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord103(NativeRecord103* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord105(NativeRecord105* a) { DestructRecord64(a); }
    internal static void DestructNativeRecord117(NativeRecord117* a) { DestructRecord64(a); }

    // ---------- shared handles of the model parts (std::shared_ptr) ----------

    /// <summary>Makes a shared handle of a new count block holding the engine object.</summary>
    internal static global::PRM.SharedBlock* NewSharedBlock(object target)
    {
        global::PRM.SharedBlock* rep = (global::PRM.SharedBlock*)@new((ulong)sizeof(global::PRM.SharedBlock));
        rep->uses = 1L;
        rep->handle = AllocSlot(target);
        return rep;
    }

    /// <summary>Adds a holder to a count block (none for null).</summary>
    internal static global::PRM.SharedBlock* AddHolder(global::PRM.SharedBlock* rep)
    {
        if (rep != null) System.Threading.Interlocked.Increment(ref rep->uses);
        return rep;
    }

    /// <summary>
    /// Drops a holder of a count block; the last holder releases the engine object (which frees
    /// its native statistics) and the block.
    /// </summary>
    internal static void DropHolder(global::PRM.SharedBlock* rep)
    {
        if (rep == null) return;
        if (System.Threading.Interlocked.Decrement(ref rep->uses) != 0L) return;
        IDisposable owned = SlotTarget(rep->handle) as IDisposable;
        FreeSlot(&rep->handle);
        delete(rep, (ulong)sizeof(global::PRM.SharedBlock));
        if (owned != null) owned.Dispose();
    }

    /// <summary>The engine object a count block shares (null for none).</summary>
    internal static object SharedTarget(global::PRM.SharedBlock* rep)
    {
        return rep == null ? null : SlotTarget(rep->handle);
    }

    /// <summary>
    /// Copy-constructs the site handle at buffer from source (an empty handle for null) and
    /// returns buffer.
    /// </summary>
    internal static NativeSiteStruct* CopySiteHandle(NativeSiteStruct* buffer, NativeSiteStruct* source)
    {
        if (source == null)
        {
            buffer->_Ptr = 0L;
            buffer->_Rep = null;
        }
        else
        {
            buffer->_Ptr = source->_Ptr;
            buffer->_Rep = AddHolder(source->_Rep);
        }
        return buffer;
    }

    /// <summary>Destroys a site handle: drops its holder and empties it.</summary>
    internal static void DestroySiteHandle(NativeSiteStruct* site)
    {
        global::PRM.SharedBlock* rep = site->_Rep;
        site->_Rep = null;
        site->_Ptr = 0L;
        DropHolder(rep);
    }

    // Whether a part's handle holds an engine object (a null pointer or empty handle does not).
    internal static bool HoldsEngineObject(NativeGridStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeBusStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeLineStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeSwitchStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeTransformerStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativePathStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeBatteryStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeUpsStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeInverterStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeLoadSectionStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeThermalLoadStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeDieselGeneratorStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeDieselTankStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeNaturalGasGeneratorStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeSolarGeneratorStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeWindGeneratorStruct* p) { return p != null && p->_Rep != null; }
    internal static bool HoldsEngineObject(NativeHydroGeneratorStruct* p) { return p != null && p->_Rep != null; }

    /// <summary>
    /// Frees a solution: drops its hold on the simulated site (the last holder frees the site
    /// and every part's statistics), then its block.
    /// </summary>
    internal static void FreeSolution(global::PRM.hispeed_solution_t* solution)
    {
        if (solution == null) return;
        DestroySiteHandle(&solution->microgrid_solutions);
        delete(solution, (ulong)sizeof(global::PRM.hispeed_solution_t));
    }

    // ---------- std::basic_string and std::filesystem::path ----------

    /// <summary>
    /// Destroys a path: frees the heap buffer of a long text (capacity of 8 wide chars or more)
    /// and leaves an empty text.
    /// </summary>
    internal static void DestroyPath(MDT.PRM.std.path* path)
    {
        CharStorage* s = &path->_Text;
        if (s->_Myres >= 8UL) delete((void*)(*(long*)s), (s->_Myres + 1UL) * 2UL);
        ClearBytes(s, sizeof(CharStorage));
        s->_Myres = 7UL;
    }

    // ---------- std::vector ----------

    /// <summary>Frees the storage of a vector of doubles and empties it.</summary>
    internal static void TidyNativeBuffer(NativeBuffer* v)
    {
        if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
        v->_Myfirst = v->_Mylast = v->_Myend = null;
    }

    /// <summary>Destroys each vector of doubles of a vector of vectors, then frees its storage.</summary>
    internal static void TidyBufferVector(BufferVector* v)
    {
        for (NativeBuffer* p = v->_Myfirst; p != v->_Mylast; p++) TidyNativeBuffer(p);
        if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
        v->_Myfirst = v->_Mylast = v->_Myend = null;
    }

    /// <summary>Frees the storage of a vector of integer-keyed entries and empties it.</summary>
    internal static void TidyEntryVector(EntryVector* v)
    {
        if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
        v->_Myfirst = v->_Mylast = v->_Myend = null;
    }

    /// <summary>Frees the storage of a vector of real-valued entries and empties it.</summary>
    internal static void TidyHandleVector(HandleVector* v)
    {
        if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
        v->_Myfirst = v->_Mylast = v->_Myend = null;
    }

    /// <summary>Destroys each full statistic of a vector, then frees its storage.</summary>
    internal static void TidyFullStatisticsVector(FullStatisticsVector* v)
    {
        for (global::PRM.Utility.FullStatistics* p = v->_Myfirst; p != v->_Mylast; p++) DestroyFullAccumulator(&p->acc);
        if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
        v->_Myfirst = v->_Mylast = v->_Myend = null;
    }

    /// <summary>Destroys each mean statistic of a vector, then frees its storage.</summary>
    internal static void TidyMeanStatisticsVector(MeanStatisticsVector* v)
    {
        for (global::PRM.Utility.MeanStatistics* p = v->_Myfirst; p != v->_Mylast; p++) DestroyMeanAccumulator(&p->acc);
        if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
        v->_Myfirst = v->_Mylast = v->_Myend = null;
    }

    /// <summary>
    /// Moves vectors of doubles into raw storage at dest: each takes over its source's storage,
    /// which is left empty. Returns the end of the moved range.
    /// </summary>
    internal static NativeBuffer* UninitializedMoveBuffers(NativeBuffer* first, NativeBuffer* last, NativeBuffer* dest, BufferAllocator* al)
    {
        for (; first != last; first++, dest++)
        {
            *dest = *first;
            first->_Myfirst = first->_Mylast = first->_Myend = null;
        }
        return dest;
    }

    /// <summary>Moves real-valued entries into raw storage at dest; returns the end of the moved range.</summary>
    internal static NativeHandle* UninitializedMoveHandles(NativeHandle* first, NativeHandle* last, NativeHandle* dest, HandleAllocator* al)
    {
        for (; first != last; first++, dest++) *dest = *first;
        return dest;
    }

    /// <summary>Grows a vector of doubles to hold at least one more value and appends it.</summary>
    internal static void PushBack(NativeBuffer* v, double value)
    {
        if (v->_Mylast == v->_Myend)
        {
            ulong size = (ulong)(v->_Mylast - v->_Myfirst);
            ulong capacity = size == 0UL ? 16UL : size * 2UL;
            if (capacity > 2305843009213693951UL) ThrowLengthError();
            ulong bytes = capacity * 8UL;
            double* storage = (double*)(bytes >= 4096UL ? AllocateAligned(bytes) : @new(bytes));
            for (ulong i = 0; i < size; i++) storage[i] = v->_Myfirst[i];
            if (v->_Myfirst != null) delete(v->_Myfirst, (ulong)((byte*)v->_Myend - (byte*)v->_Myfirst));
            v->_Myfirst = storage;
            v->_Mylast = storage + size;
            v->_Myend = storage + capacity;
        }
        *v->_Mylast++ = value;
    }

    /// <summary>Copies a vector of doubles into an empty one.</summary>
    internal static void CopyBuffer(NativeBuffer* target, NativeBuffer* source)
    {
        target->_Myfirst = target->_Mylast = target->_Myend = null;
        for (double* p = source->_Myfirst; p != source->_Mylast; p++) PushBack(target, *p);
    }

    // ---------- std::list ----------

    /// <summary>
    /// Frees every node of a circular list after its head (the head itself is freed by the
    /// caller): each node is 128 bytes.
    /// </summary>
    internal static void DestroyListNodes(NodeAllocator* al, ListNode* head)
    {
        if (head == null) return;
        ListNode* node = head->_Next;
        while (node != null && node != head)
        {
            ListNode* next = node->_Next;
            delete(node, 128UL);
            node = next;
        }
        head->_Next = head->_Prev = head;
    }

    /// <summary>Frees the nodes and head of a tracked list and empties it.</summary>
    internal static void TidyTrackedList(TrackedList* list)
    {
        ListNode* head = list->_List._Myhead;
        if (head != null)
        {
            DestroyListNodes((NodeAllocator*)list, head);
            delete(head, 128UL);
        }
        list->_List._Myhead = null;
        list->_List._Mysize = 0UL;
    }

    /// <summary>
    /// Releases the proxy of a container. A release build tracks no iterators, so the proxy
    /// slot only has to be emptied.
    /// </summary>
    internal static void DestroyContainerProxyBase(ContainerProxyBase* a)
    {
        a->_Myproxy = 0L;
    }

    /// <summary>Detaches an iterator from its container.</summary>
    internal static void DestroyIteratorOwnerBase(IteratorOwnerBase* a)
    {
        a->_Mycont = 0L;
    }
}
