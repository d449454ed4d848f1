/*
 * Provides static helpers for a microgrid model, along with low-level native memory and pointer
 * helpers. The model helpers clone constraint entities onto a Microgrid, log every other
 * constraint of the same type found in the sender's microgrid, check improvement types, and
 * install Response objects into a per-model upgrade configuration. The native helpers place
 * objects at given addresses and hand out byte and char buffers, split at a 4096-byte threshold
 * between AllocateLargeBlock and @new. They also move raw pointers into and out of allocation
 * handles, and reinterpret or forward layout pointers. Many of the layout helpers only return
 * their argument or write nothing, so their whole effect lies with the caller.
 */
using System.Runtime.InteropServices;
using msclr;
using System.Numerics;

using Common.Constants;
using Common.Entities;
using Common.Logging;
using Common.Exceptions;
using Common.Util;

using DRANONO;
using DRANONO;

using MDT;
using MDT.Enums;
using MDT.Entities;
using MDT.Parameters;
using MDT.PRM;

internal partial class Module1
{
    /// <summary>
    /// Returns the supplied address as the object's location and does not read size or tag; the tag
    /// type only picks this overload from the other PlacementNew versions.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, CommonUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// Two-argument form with the same result: the caller's address comes back untouched, so
    /// whatever is built there lives in memory the caller already holds.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong _Size, void* _Where)
    {
        return _Where;
    }

    /// <summary>
    /// long.MaxValue is 9223372036854775807, the same ceiling that the char-count guards below
    /// compare against.
    /// </summary>
    internal static long MaxLongValue()
    {
        return long.MaxValue;
    }

    /// <summary>
    /// Hands the exception_ptr to __ExceptionPtrDestroy; the pointer variable itself is left as it
    /// was.
    /// </summary>
    internal static unsafe void DestroyExceptionPtr(NativeLayouts.exception_ptr* ptr)
    {
        __ExceptionPtrDestroy(ptr);
    }

    /// <summary>
    /// Copies _Rhs into ptr through __ExceptionPtrCopy and returns ptr, so the caller can chain the
    /// assignment or reuse its result.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe NativeLayouts.exception_ptr* AssignExceptionPtr(NativeLayouts.exception_ptr* ptr, NativeLayouts.exception_ptr* _Rhs)
    {
        __ExceptionPtrCopy(ptr, _Rhs);
        return ptr;
    }

    internal static unsafe void* AllocateBytes(ulong _Bytes)
    {
        return @new(_Bytes);
    }

    /// <summary>
    /// Writes nothing to the container, and MoveContainerBase and AttachContainerAllocator below
    /// likewise leave their arguments as they are.
    /// </summary>
    internal static unsafe void InitContainerBase(NativeLayouts._Container_base0* container)
    {
    }

    internal static unsafe void MoveContainerBase(NativeLayouts._Container_base0* container, NativeLayouts._Container_base0* other)
    {
    }

    internal static unsafe void AttachContainerAllocator(NativeLayouts._Container_base0* container, NativeLayouts._Fake_allocator* allocator)
    {
    }

    /// <summary>
    /// Copies the first eight bytes of _Right over iterator as one long and returns iterator; bytes
    /// past those eight are not copied.
    /// </summary>
    internal static unsafe NativeLayouts._Iterator_base12* CopyIteratorBase(NativeLayouts._Iterator_base12* iterator, NativeLayouts._Iterator_base12* _Right)
    {
        *(long*)iterator = *(long*)_Right;
        return iterator;
    }

    /// <summary>
    /// Returns proxy as given, reading neither the allocator nor the container, and
    /// ResetFakeProxyPtr below writes nothing to it either.
    /// </summary>
    internal static unsafe NativeLayouts._Fake_proxy_ptr_impl* CreateFakeProxyPtr(NativeLayouts._Fake_proxy_ptr_impl* proxy, NativeLayouts._Fake_allocator* allocator, NativeLayouts._Container_base0* container)
    {
        return proxy;
    }

    internal static unsafe void ResetFakeProxyPtr(NativeLayouts._Fake_proxy_ptr_impl* proxy)
    {
    }

    /// <summary>
    /// Always returns resp unchanged, and registers it for modCon only when installResp is true, so
    /// a false flag hands back a response the upgrade configuration never sees.
    /// </summary>
    internal static Response InstallResponse(SOSUpgradeConfiguration upgConfig, Response resp, ModelConstraint modCon, [MarshalAs(UnmanagedType.U1)] bool installResp)
    {
        if (!installResp)
            return resp;

        // The target configuration is chosen by modCon.Model rather than passed in, so one
        // upgConfig can serve constraints belonging to any model it covers.
        upgConfig.get_ModelUpgradeConfig(modCon.Model).set_Response(modCon, resp);
        return resp;
    }

    /// <summary>
    /// Wraps respSingVal in a new Response and follows the same flag rule as InstallResponse:
    /// CreateAndInstallResponse(cfg, 0.95, c, false) returns a Response built from 0.95 and leaves
    /// cfg unchanged.
    /// </summary>
    internal static Response CreateAndInstallResponse(SOSUpgradeConfiguration upgConfig, double respSingVal, ModelConstraint modCon, [MarshalAs(UnmanagedType.U1)] bool installResp)
    {
        Response response = new Response(respSingVal);
        if (installResp)
            upgConfig.get_ModelUpgradeConfig(modCon.Model).set_Response(modCon, response);
        return response;
    }

    /// <summary>
    /// Reads the buffer pointer held in the handle's first slot and writes null into that slot
    /// before returning it, so the buffer passes to the caller and a later FreeHandle on this
    /// handle no longer reaches it.
    /// </summary>
    internal static unsafe sbyte* TakeHandleValue(msclr.interop.details.AllocationHandle* handle)
    {
        sbyte* value = *(sbyte**)handle;
        *(sbyte**)handle = null;
        return value;
    }

    /// <summary>
    /// Returns the same pointer as TakeHandleValue but leaves it in the handle, so the handle keeps
    /// the buffer.
    /// </summary>
    internal static unsafe sbyte* PeekHandleValue(msclr.interop.details.AllocationHandle* handle)
    {
        return *(sbyte**)handle;
    }

    /// <summary>
    /// Passes the stored pointer to DeleteArray without clearing the slot; after a TakeHandleValue
    /// call the slot holds null, and that null is what DeleteArray then receives.
    /// </summary>
    internal static unsafe void FreeHandle(msclr.interop.details.AllocationHandle* handle)
    {
        DeleteArray(*(sbyte**)handle);
    }

    /// <summary>
    /// Stores a new AllocateArray block of _size in the handle's first slot, replacing any pointer
    /// already there, and returns the handle so the call can be chained.
    /// </summary>
    internal static unsafe msclr.interop.details.AllocationHandle* AllocateHandle(msclr.interop.details.AllocationHandle* handle, ulong _size)
    {
        *(sbyte**)handle = (sbyte*)AllocateArray(_size);
        return handle;
    }

    /// <summary>
    /// Writes nothing to the value, and the Destroy helpers for BufferHandle, PointerWrapper,
    /// PointerWrapperAlt and their base types below do the same.
    /// </summary>
    internal static unsafe void DestroyValueBuffer(NativeLayouts.ValueBuffer* value)
    {
    }

    internal static unsafe void DestroyBufferHandle(NativeLayouts.BufferHandle* value)
    {
    }

    internal static unsafe void DestroyPointerWrapper(NativeLayouts.PointerWrapper* value)
    {
    }

    internal static unsafe void DestroyPointerWrapperAlt(NativeLayouts.PointerWrapperAlt* value)
    {
    }

    /// <summary>
    /// Reinterprets the SizeHolder address as CharStorage without moving any data, so both views
    /// share the same bytes; the other Cast helpers in this class work the same way.
    /// </summary>
    internal static unsafe NativeLayouts.CharStorage* CastSizeHolderToCharStorage(NativeLayouts.SizeHolder* source)
    {
        return (NativeLayouts.CharStorage*)source;
    }

    internal static unsafe void DestroyPointerWrapperBase(NativeLayouts.PointerWrapper.PointerWrapperBase* value)
    {
    }

    internal static unsafe NativeLayouts.SByteStorage* CastSizeHolderAltToSByteStorage(NativeLayouts.SizeHolderAlt* source)
    {
        return (NativeLayouts.SByteStorage*)source;
    }

    internal static unsafe NativeLayouts.SByteStorage* CastSizeHolderAltToSByteStorageAlt(NativeLayouts.SizeHolderAlt* source)
    {
        return (NativeLayouts.SByteStorage*)source;
    }

    internal static unsafe void DestroyPointerWrapperAltBase(NativeLayouts.PointerWrapperAlt.PointerWrapperAltBase* value)
    {
    }

    /// <summary>
    /// Returns target without reading _Al, so the assignment leaves target's bytes unchanged;
    /// AssignCharStorage below behaves the same.
    /// </summary>
    internal static unsafe NativeLayouts.SByteStorage* AssignSByteStorage(NativeLayouts.SByteStorage* target, NativeLayouts.SByteStorage* _Al)
    {
        return target;
    }

    /// <summary>
    /// Returns the pointer to the larger value and prefers _Left on ties: left 5 and right 5 give
    /// _Left, while left 3 and right 8 give _Right.
    /// </summary>
    internal static unsafe ulong* MaxULongPtr(ulong* _Left, ulong* _Right)
    {
        return *_Left >= *_Right ? _Left : _Right;
    }

    internal static unsafe NativeLayouts.CharStorage* CastValueBufferToCharStorage(NativeLayouts.ValueBuffer* source)
    {
        return (NativeLayouts.CharStorage*)source;
    }

    internal static unsafe NativeLayouts.CharStorage* CastSizeHolderToCharStorageAlt(NativeLayouts.SizeHolder* source)
    {
        return (NativeLayouts.CharStorage*)source;
    }

    /// <summary>
    /// Leaves target unchanged, and CopySizeHolderAlt below does likewise.
    /// </summary>
    internal static unsafe void CopySizeHolder(NativeLayouts.SizeHolder* target, NativeLayouts.SizeHolder* _Right)
    {
    }

    internal static unsafe NativeLayouts.CharStorage* AssignCharStorage(NativeLayouts.CharStorage* target, NativeLayouts.CharStorage* _Al)
    {
        return target;
    }

    internal static unsafe NativeLayouts.SByteStorage* CastBufferHandleToSByteStorage(NativeLayouts.BufferHandle* source)
    {
        return (NativeLayouts.SByteStorage*)source;
    }

    internal static unsafe NativeLayouts.SByteStorage* CastBufferHandleToSByteStorageAlt(NativeLayouts.BufferHandle* source)
    {
        return (NativeLayouts.SByteStorage*)source;
    }

    internal static unsafe void CopySizeHolderAlt(NativeLayouts.SizeHolderAlt* target, NativeLayouts.SizeHolderAlt* _Right)
    {
    }

    /// <summary>
    /// Reports 9223372036854775807 whatever source points to; the SizeHolder version below reports
    /// one less.
    /// </summary>
    internal static unsafe ulong MaxSizeOfSizeHolderAlt(NativeLayouts.SizeHolderAlt* source)
    {
        return 9223372036854775807UL;
    }

    internal static unsafe sbyte* AllocateSByteBuffer(NativeLayouts.SByteStorage* storage, ulong _Count)
    {
        void* buffer;
        if (_Count >= 4096UL)
            buffer = AllocateLargeBlock(_Count);
        else if (_Count != 0UL)
            buffer = @new(_Count);
        else
            buffer = null;
        return (sbyte*)buffer;
    }

    internal static unsafe void CopySByte(sbyte* _Left, sbyte* _Right)
    {
        *_Left = *_Right;
    }

    internal static unsafe void CopyChar(char* _Left, char* _Right)
    {
        *_Left = *_Right;
    }

    internal static unsafe NativeLayouts.CharStorage* CastValueBufferToCharStorageAlt(NativeLayouts.ValueBuffer* source)
    {
        return (NativeLayouts.CharStorage*)source;
    }

    /// <summary>
    /// One less than MaxSizeOfSizeHolderAlt, so the reported size limit here is 9223372036854775806.
    /// </summary>
    internal static unsafe ulong MaxSizeOfSizeHolder(NativeLayouts.SizeHolder* source)
    {
        return 9223372036854775806UL;
    }

    /// <summary>
    /// A count above 9223372036854775807 is passed to ThrowArrayLengthError before doubling; the
    /// largest count that passes gives 18446744073709551614 bytes, which still fits in a ulong.
    /// </summary>
    internal static unsafe char* AllocateCharBuffer(NativeLayouts.CharStorage* storage, ulong _Count)
    {
        if (_Count > 9223372036854775807UL)
            ThrowArrayLengthError();

        // Each char takes two bytes. For example, 2048 chars become 4096 bytes and take the
        // large-block path, 2047 chars become 4094 bytes and go to @new, and 0 chars give null.
        ulong bytes = _Count * 2UL;
        void* buffer;
        // The 4096-byte threshold is checked on the byte count, not on the char count, so the
        // split matches AllocateSByteBuffer and AllocateBytesOrNull.
        if (bytes >= 4096UL)
            buffer = AllocateLargeBlock(bytes);
        else if (bytes != 0UL)
            buffer = @new(bytes);
        else
            buffer = null;
        return (char*)buffer;
    }

    /// <summary>
    /// Reports ulong.MaxValue, 18446744073709551615, for byte storage without reading the storage
    /// pointer.
    /// </summary>
    internal static unsafe ulong MaxSizeOfSByteStorage(NativeLayouts.SByteStorage* storage)
    {
        return ulong.MaxValue;
    }

    /// <summary>
    /// Reports long.MaxValue, the same ceiling that AllocateCharBuffer and DoubleCount enforce
    /// before they double a char count.
    /// </summary>
    internal static unsafe ulong MaxSizeOfCharStorage(NativeLayouts.CharStorage* storage)
    {
        return 9223372036854775807UL;
    }

    /// <summary>
    /// Throws ApplicationError, naming toClone, for a null target model or for a Model that is not
    /// an MDT.Microgrid; otherwise it builds the copy with the copying constructor bound to that
    /// microgrid and passes copyUID through unchanged.
    /// </summary>
    internal static IModelEntity CloneAverageEnergySuppliedByRenewables(AverageEnergySuppliedByRenewables toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        // The as-cast yields null for any model that is not a Microgrid, and the next check turns
        // that into an error that also names the model it received.
        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new AverageEnergySuppliedByRenewables(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Readies errLog first, then walks every constraint of the sender's microgrid and calls
    /// AddEntryIf once for each other constraint of this type or a derived type. A microgrid with
    /// three such constraints gives two calls per constraint checked, and a lone constraint gives
    /// none.
    /// </summary>
    internal static Log LogAverageEnergySuppliedByRenewables(Log errLog, AverageEnergySuppliedByRenewables sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        // ValidateLog takes errLog by ref and may replace it, so the log returned at the end is
        // the validated one.
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            // The reference comparison skips the sender, so it is never reported against itself.
            if (object.ReferenceEquals(constraint, sender))
                continue;

            AverageEnergySuppliedByRenewables other = constraint as AverageEnergySuppliedByRenewables;
            if (object.ReferenceEquals(other, null))
                continue;

            // The message arguments are, in order, the sender, its microgrid and the other
            // constraint, each with its first character upper-cased.
            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            // Whether an entry is actually written is decided by AddEntryIf, using errTag and
            // Driver.LogEntryRegistry.
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Returns the pointer to the smaller value and prefers _Left on ties: left 3 and right 8 give
    /// _Left, left 9 and right 4 give _Right, and left 5 and right 5 give _Left.
    /// </summary>
    internal static unsafe ulong* MaxULongPtrRight(ulong* _Left, ulong* _Right)
    {
        return *_Right >= *_Left ? _Left : _Right;
    }

    /// <summary>
    /// This and the other Forward helpers return their argument unchanged, so the call adds no
    /// work.
    /// </summary>
    internal static unsafe NativeLayouts.CharStorage* ForwardCharStorage(NativeLayouts.CharStorage* _Arg)
    {
        return _Arg;
    }

    internal static unsafe NativeLayouts.SByteStorage* ForwardSByteStorage(NativeLayouts.SByteStorage* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void DestroyCharPtr(char** _Obj)
    {
    }

    /// <summary>
    /// Copies the pointer held in value into _Obj while value keeps its own copy, so both slots
    /// then refer to the same buffer.
    /// </summary>
    internal static unsafe void AssignCharPtr(char** _Obj, char** value)
    {
        *_Obj = *value;
    }

    internal static unsafe char* ForwardCharPtr(char* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe void DestroySBytePtr(sbyte** _Obj)
    {
    }

    internal static unsafe void AssignSBytePtr(sbyte** _Obj, sbyte** value)
    {
        *_Obj = *value;
    }

    internal static unsafe sbyte* ForwardSBytePtr(sbyte* _Ptr)
    {
        return _Ptr;
    }

    /// <summary>
    /// Performs the same copy as AssignSBytePtr and does not clear the source slot; MoveCharPtr
    /// below matches it for char pointers.
    /// </summary>
    internal static unsafe void MoveSBytePtr(sbyte** _Obj, sbyte** value)
    {
        *_Obj = *value;
    }

    internal static unsafe NativeLayouts.PointerWrapper* ForwardPointerWrapper(NativeLayouts.PointerWrapper* _Val)
    {
        return _Val;
    }

    internal static unsafe void MoveCharPtr(char** _Obj, char** value)
    {
        *_Obj = *value;
    }

    internal static unsafe NativeLayouts.PointerWrapper* ForwardPointerWrapper2(NativeLayouts.PointerWrapper* _Val)
    {
        return _Val;
    }

    internal static unsafe NativeLayouts.PointerWrapperAlt* ForwardPointerWrapperAlt(NativeLayouts.PointerWrapperAlt* _Val)
    {
        return _Val;
    }

    internal static unsafe NativeLayouts.PointerWrapperAlt* ForwardPointerWrapperAlt2(NativeLayouts.PointerWrapperAlt* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Returns the count as given, with no range check, unlike DoubleCount.
    /// </summary>
    internal static ulong ForwardCount(ulong _Count)
    {
        return _Count;
    }

    internal static unsafe void* AllocateBytesOrNull(ulong _Bytes)
    {
        if (_Bytes >= 4096UL)
            return AllocateLargeBlock(_Bytes);
        if (_Bytes != 0UL)
            return @new(_Bytes);
        return null;
    }

    /// <summary>
    /// A count of 10 gives 20, and the largest count the guard accepts, 9223372036854775807, gives
    /// 18446744073709551614, one below ulong.MaxValue, so the multiply cannot wrap.
    /// </summary>
    internal static ulong DoubleCount(ulong _Count)
    {
        if (_Count > 9223372036854775807UL)
            ThrowArrayLengthError();
        return _Count * 2UL;
    }

    /// <summary>
    /// Writes zero over the first eight bytes of the base and returns the same address;
    /// ZeroPointerWrapperAltBase below does the same for the Alt layout.
    /// </summary>
    internal static unsafe NativeLayouts.PointerWrapper.PointerWrapperBase* ZeroPointerWrapperBase(NativeLayouts.PointerWrapper.PointerWrapperBase* value)
    {
        *(long*)value = 0L;
        return value;
    }

    internal static unsafe NativeLayouts.PointerWrapperAlt.PointerWrapperAltBase* ZeroPointerWrapperAltBase(NativeLayouts.PointerWrapperAlt.PointerWrapperAltBase* value)
    {
        *(long*)value = 0L;
        return value;
    }

    internal static unsafe NativeLayouts.CharStorage* ForwardCharStorageAlt(NativeLayouts.CharStorage* _Arg)
    {
        return _Arg;
    }

    internal static unsafe NativeLayouts.SByteStorage* ForwardSByteStorageAlt(NativeLayouts.SByteStorage* _Arg)
    {
        return _Arg;
    }

    internal static unsafe char** ForwardCharPtrPtr(char** _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Returns the address of the char* slot itself, typed as void*, not the char* stored in it.
    /// </summary>
    internal static unsafe void* CharPtrToVoid(char** _It)
    {
        return _It;
    }

    internal static unsafe char** ForwardCharPtrPtrAlt(char** _Arg)
    {
        return _Arg;
    }

    internal static unsafe sbyte** ForwardSBytePtrPtr(sbyte** _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Like CharPtrToVoid, returns the address of the sbyte* slot rather than the pointer held
    /// there.
    /// </summary>
    internal static unsafe void* SBytePtrToVoid(sbyte** _It)
    {
        return _It;
    }

    internal static unsafe sbyte** ForwardSBytePtrPtrArg(sbyte** _Arg)
    {
        return _Arg;
    }

    internal static unsafe sbyte** ForwardSBytePtrPtrAlt(sbyte** _Arg)
    {
        return _Arg;
    }

    internal static unsafe char** ForwardCharPtrPtrArg(char** _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// As with the other PlacementNew overloads, _Where comes back unchanged; the
    /// OverloadDurationUnit tag type only selects this version.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, OverloadDurationUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// Applies the same two model checks as the other Clone helpers before calling the copying
    /// constructor, so a null or non-Microgrid forModel never reaches that constructor.
    /// </summary>
    internal static IModelEntity CloneAverageOverloadDurationConstraint(AverageOverloadDurationConstraint toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new AverageOverloadDurationConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Reports each other AverageOverloadDurationConstraint that shares the sender's microgrid,
    /// making one AddEntryIf call per match and skipping the sender by reference.
    /// </summary>
    internal static Log LogAverageOverloadDurationConstraint(Log errLog, AverageOverloadDurationConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
                continue;

            AverageOverloadDurationConstraint other = constraint as AverageOverloadDurationConstraint;
            if (object.ReferenceEquals(other, null))
                continue;

            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Returns the given address; only the EnergySpilledUnit tag type tells this overload apart.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, EnergySpilledUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// Rejects a null model or a non-Microgrid model with ApplicationError, and otherwise copies
    /// the spilled-energy constraint onto that microgrid.
    /// </summary>
    internal static IModelEntity CloneAverageRenewableEnergySpilledConstraint(AverageRenewableEnergySpilledConstraint toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new AverageRenewableEnergySpilledConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Matches only AverageRenewableEnergySpilledConstraint instances or subclasses, so constraints
    /// of other types in the same microgrid add nothing to the log.
    /// </summary>
    internal static Log LogAverageRenewableEnergySpilledConstraint(Log errLog, AverageRenewableEnergySpilledConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
                continue;

            AverageRenewableEnergySpilledConstraint other = constraint as AverageRenewableEnergySpilledConstraint;
            if (object.ReferenceEquals(other, null))
                continue;

            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Returns _Where unchanged for the PenetrationUnit tag.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, PenetrationUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// The copy is always bound to the Microgrid cast from forModel, never to toClone's own model.
    /// </summary>
    internal static IModelEntity CloneAverageRenewablePenetrationConstraint(AverageRenewablePenetrationConstraint toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new AverageRenewablePenetrationConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Returns the validated log even when the microgrid holds no other penetration constraint and
    /// AddEntryIf is never called.
    /// </summary>
    internal static Log LogAverageRenewablePenetrationConstraint(Log errLog, AverageRenewablePenetrationConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
                continue;

            AverageRenewablePenetrationConstraint other = constraint as AverageRenewablePenetrationConstraint;
            if (object.ReferenceEquals(other, null))
                continue;

            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Returns _Where unchanged for the SpinningReserveUnit tag.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, SpinningReserveUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// Both guard checks run before any copying, so a failed clone creates no partial object.
    /// </summary>
    internal static IModelEntity CloneAverageSpinningReserveConstraint(AverageSpinningReserveConstraint toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new AverageSpinningReserveConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Iterates sender.Microgrid.Constraints, so the sender must already belong to a microgrid for
    /// the walk to find its duplicates.
    /// </summary>
    internal static Log LogAverageSpinningReserveConstraint(Log errLog, AverageSpinningReserveConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
                continue;

            AverageSpinningReserveConstraint other = constraint as AverageSpinningReserveConstraint;
            if (object.ReferenceEquals(other, null))
                continue;

            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Runs the general improvement-type test first and keeps the log it returns. An
    /// extra entry is added only when the type equals badImpType.
    /// </summary>
    internal static Log CheckSpinningReserveImprovementType(Log errLog, AverageSpinningReserveConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        // The reassignment matters, because TestImprovementType may return a different log object
        // than the one passed in.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        if (sender.ImprovementType == badImpType)
        {
            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            // The third argument is the enum's display value fetched under the key "Name", not an
            // upper-cased ID as in the duplicate checks.
            args[2] = Common.Util.UtilFuncs.GetEnumDisplayValue<ImprovementType>(sender.ImprovementType, "Name");
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Returns _Where unchanged for the DieselEfficiencyUnit tag.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, DieselEfficiencyUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// Follows the same null and Microgrid checks as the other Clone helpers; the error text names
    /// toClone and, on a type mismatch, also the model received.
    /// </summary>
    internal static IModelEntity CloneDieselEfficiencyConstraint(DieselEfficiencyConstraint toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new DieselEfficiencyConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Reports each other DieselEfficiencyConstraint in the sender's microgrid, one AddEntryIf call
    /// each, with the sender excluded by reference.
    /// </summary>
    internal static Log LogDieselEfficiencyConstraint(Log errLog, DieselEfficiencyConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
                continue;

            DieselEfficiencyConstraint other = constraint as DieselEfficiencyConstraint;
            if (object.ReferenceEquals(other, null))
                continue;

            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Always runs the general TestImprovementType check first and keeps the log it returns, then
    /// adds one more entry only when ImprovementType equals badImpType; any other value leaves just
    /// the general check's result.
    /// </summary>
    internal static Log CheckDieselEfficiencyImprovementType(Log errLog, DieselEfficiencyConstraint sender, int errTag, ImprovementType badImpType, LogEntryManager<int> LOGENTMGR)
    {
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        if (sender.ImprovementType == badImpType)
        {
            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.GetEnumDisplayValue<ImprovementType>(sender.ImprovementType, "Name");
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }

    /// <summary>
    /// Returns _Where unchanged for the DieselFuelUnit tag.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, DieselFuelUnit.__clr_placement_new_t tag)
    {
        return _Where;
    }

    /// <summary>
    /// Fails with ApplicationError for a null or non-Microgrid target model before calling the
    /// copying constructor, which receives copyUID unchanged.
    /// </summary>
    internal static IModelEntity CloneDieselFuelConstraint(DieselFuelConstraint toClone, Model forModel, [MarshalAs(UnmanagedType.U1)] bool copyUID)
    {
        if (object.ReferenceEquals(forModel, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " for a null model.");

        MDT.Microgrid microgrid = forModel as MDT.Microgrid;
        if (object.ReferenceEquals(microgrid, null))
            throw new ApplicationError("Attempt to clone " + toClone.GetTypeAndIDString() + " without providing a Microgrid model.  Received a " + forModel.GetTypeAndIDString());

        return new DieselFuelConstraint(toClone, microgrid, copyUID);
    }

    /// <summary>
    /// Like the other duplicate checks: every other DieselFuelConstraint sharing the sender's
    /// microgrid produces one AddEntryIf call, carrying the sender, the microgrid and the other
    /// constraint as arguments.
    /// </summary>
    internal static Log LogDieselFuelConstraint(Log errLog, DieselFuelConstraint sender, int errTag, LogEntryManager<int> LOGENTMGR)
    {
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        foreach (ModelConstraint constraint in sender.Microgrid.Constraints)
        {
            if (object.ReferenceEquals(constraint, sender))
                continue;

            DieselFuelConstraint other = constraint as DieselFuelConstraint;
            if (object.ReferenceEquals(other, null))
                continue;

            object[] args = new object[3];
            args[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            args[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            args[2] = Common.Util.UtilFuncs.FirstCharUpper(other.GetTypeAndIDString());
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, Driver.LogEntryRegistry, args);
        }
        return errLog;
    }
}
