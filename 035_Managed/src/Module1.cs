/*
 * Bridges a native optimisation core and managed code: it writes solutions as tab-separated text
 * and forwards evaluation and stream-sync calls to native entry points. The remaining methods
 * treat a native 8-byte slot as storage for a GCHandle's IntPtr, so native objects can reach a
 * managed evaluator, stream hijacker, writer or delegate. Each such object kind has a set of
 * Assign, Get and Free methods over its slot. Assign fills the slot, Get reads the target back,
 * and Free releases the handle and zeroes the slot.
 */
using System;

internal partial class Module1 {
    /// <summary>
    /// Has no managed body; the runtime binds it to native code, and the result is marshalled as a
    /// one-byte bool.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static extern unsafe bool EvaluateWithGeneticEvaluator(SOLLENIX.Algorithms.GeneticAlgorithmEvaluator* evaluator, SOLLENIX.Utilities.Design* des);

    /// <summary>
    /// Binds an export of the C++ runtime library by its decorated name; it takes a basic_streambuf
    /// pointer and returns an int status.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcp140.dll", EntryPoint = "?pubsync@?$basic_streambuf@DU?$char_traits@D@std@@@std@@QEAAHXZ", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    internal static extern unsafe int SyncStreamBuffer(std.basic_streambuf* buffer);

    /// <summary>
    /// Writes one solution as tab-separated fields with no line end, in this order: variables, then
    /// objectives, then constraints. For example, 3 variables, 2 objectives and 1 constraint give
    /// "v0\tv1\tv2\to0\to1\tc0". An exception from a getter, Convert or the writer ends output
    /// silently, leaving whatever was already written.
    /// </summary>
    internal static void WriteSolution(SOLLENIX.FrontEnd.Managed.MSolution sol, System.IO.TextWriter stream) {
        try {
            int ndv = Convert.ToInt32(sol.GetNDV());
            // The last variable is written outside the loop so no trailing tab follows it. With
            // zero variables nothing is written here, and any objective fields then begin with a
            // tab.
            if (ndv > 0) {
                for (int i = 0; i < ndv - 1; i++) {
                    double variable = sol.GetVariable((ulong)i);
                    stream.Write(variable.ToString());
                    stream.Write("\t");
                }
                stream.Write(sol.GetVariable((ulong)(ndv - 1)));
            }
            // Objective and constraint fields appear only for a solution that is evaluated and not
            // ill-conditioned. Otherwise the line holds just the variables.
            if (sol.IsEvaluated() && !sol.IsIllconditioned()) {
                int nof = Convert.ToInt32(sol.GetNOF());
                int ncn = Convert.ToInt32(sol.GetNCN());
                for (int i = 0; i < nof; i++) {
                    stream.Write("\t");
                    double objective = sol.GetObjective((ulong)i);
                    stream.Write(objective.ToString());
                }
                for (int i = 0; i < ncn; i++) {
                    stream.Write("\t");
                    double constraint = sol.GetConstraint((ulong)i);
                    stream.Write(constraint.ToString());
                }
            }
        } catch (Exception) {
        }
    }

    /// <summary>
    /// Writes one solution per line. WriteSolution handles its own exceptions, so this catch only
    /// sees failures from Count, the indexer or WriteLine, and those stop the remaining solutions.
    /// </summary>
    internal static void WriteSolutions(SOLLENIX.FrontEnd.Managed.SolutionVector sols, System.IO.TextWriter stream) {
        try {
            for (int i = 0; i < sols.Count; i++) {
                WriteSolution(sols[i], stream);
                stream.WriteLine();
            }
        } catch (Exception) {
        }
    }

    /// <summary>
    /// Releases the handle only if it is allocated, so an unallocated handle is left alone.
    /// </summary>
    internal static unsafe void ReleaseDesignHandle(SOLLENIX.Utilities.Design* des) {
        System.Runtime.InteropServices.GCHandle handle = GetDesignTagHandle(des);
        if (handle.IsAllocated) {
            handle.Free();
        }
    }

    /// <summary>
    /// Reinterprets the base evaluator pointer as a genetic-algorithm evaluator without any address
    /// adjustment. The object must really be of that type at that same address.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool EvaluateDesign(SOLLENIX.FrontEnd.Managed.BaseEvaluator* evaluator, SOLLENIX.Utilities.Design* des) {
        return EvaluateWithGeneticEvaluator((SOLLENIX.Algorithms.GeneticAlgorithmEvaluator*)evaluator, des);
    }

    [System.Security.SecuritySafeCritical]
    internal static unsafe SOLLENIX.FrontEnd.Managed.MEvaluator GetEvaluator(EvaluatorHandle* slot) {
        // The slot's first 8 bytes are read as the IntPtr of a GCHandle. A zeroed slot does not
        // name a handle.
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        return (SOLLENIX.FrontEnd.Managed.MEvaluator)handle.Target;
    }

    /// <summary>
    /// Frees the handle and then zeroes the slot, so the slot no longer refers to the released
    /// handle.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void FreeEvaluatorHandle(EvaluatorHandle* slot) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        handle.Free();
        *(long*)slot = 0L;
    }

    /// <summary>
    /// Copies by allocating a new GCHandle to the source's target rather than sharing the source's
    /// IntPtr. Each slot then owns its own handle and must be freed on its own. The previous
    /// contents of the destination slot are overwritten without being read.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe EvaluatorHandle* AssignEvaluatorHandle(EvaluatorHandle* slot, EvaluatorHandle* source) {
        System.Runtime.InteropServices.GCHandle sourceHandle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)source));
        System.Runtime.InteropServices.GCHandle copy = System.Runtime.InteropServices.GCHandle.Alloc(sourceHandle.Target);
        *(long*)slot = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(copy);
        return slot;
    }

    /// <summary>
    /// Pins nothing; GCHandle.Alloc with the default Normal type only keeps the evaluator alive
    /// until the handle is freed.
    /// </summary>
    internal static unsafe EvaluatorHandle* AssignEvaluatorHandle(EvaluatorHandle* slot, SOLLENIX.FrontEnd.Managed.MEvaluator evaluator) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.Alloc(evaluator);
        *(long*)slot = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(handle);
        return slot;
    }

    /// <summary>
    /// Wraps the native identifier in a managed object and calls the tied delegate with it as the
    /// only argument. The result must be a bool, or the cast throws. DynamicInvoke wraps any
    /// exception from the delegate in TargetInvocationException.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool InvokePredicate(SOLLENIX.FrontEnd.Managed.detail.PredicateTie* tie, SOLLENIX.Utilities.MessageBoard.MessageIdentifier* msgId) {
        object[] args = new object[1];
        args[0] = new SOLLENIX.FrontEnd.Managed.MMessageBoard.MessageIdentifier(msgId);
        return (bool)GetTieDelegate((TieBlock*)tie).DynamicInvoke(args);
    }

    /// <summary>
    /// Same dispatch as InvokePredicate, but wraps a native message and ignores the delegate's
    /// return value.
    /// </summary>
    internal static unsafe void InvokeCallback(SOLLENIX.FrontEnd.Managed.detail.CallbackTie* tie, SOLLENIX.Utilities.MessageBoard.Message* msg) {
        object[] args = new object[1];
        args[0] = new SOLLENIX.FrontEnd.Managed.MMessageBoard.Message(msg);
        GetTieDelegate((TieBlock*)tie).DynamicInvoke(args);
    }

    /// <summary>
    /// Callback and predicate ties are both cast to TieBlock, so each must hold the delegate's
    /// handle in its first 8 bytes.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe Delegate GetTieDelegate(TieBlock* tie) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)tie));
        return (Delegate)handle.Target;
    }

    /// <summary>
    /// Frees the delegate's handle and zeroes the tie, following the same pattern as the evaluator
    /// slot.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void FreeTie(TieBlock* tie) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)tie));
        handle.Free();
        *(long*)tie = 0L;
    }

    /// <summary>
    /// Gives the destination tie a fresh handle to the source's delegate, so freeing one tie leaves
    /// the other valid.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe TieBlock* AssignTie(TieBlock* tie, TieBlock* source) {
        System.Runtime.InteropServices.GCHandle sourceHandle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)source));
        System.Runtime.InteropServices.GCHandle copy = System.Runtime.InteropServices.GCHandle.Alloc(sourceHandle.Target);
        *(long*)tie = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(copy);
        return tie;
    }

    /// <summary>
    /// Stores a new handle to the delegate, which keeps it reachable while native code holds the
    /// tie.
    /// </summary>
    internal static unsafe TieBlock* AssignTie(TieBlock* tie, Delegate target) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.Alloc(target);
        *(long*)tie = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(handle);
        return tie;
    }

    /// <summary>
    /// Passes the hijacker's address unchanged as a stream buffer, so the hijacker must begin with
    /// a basic_streambuf at that address.
    /// </summary>
    internal static unsafe int SyncHijacker(SOLLENIX.FrontEnd.Managed.StreamHijacker* hijacker) {
        return SyncStreamBuffer((std.basic_streambuf*)hijacker);
    }

    /// <summary>
    /// Reads the slot as a GCHandle and casts its target to the hijacker type. The cast throws if
    /// the handle holds another type.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe SOLLENIX.FrontEnd.Managed.MStreamHijacker GetHijacker(HijackerHandle* slot) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        return (SOLLENIX.FrontEnd.Managed.MStreamHijacker)handle.Target;
    }

    /// <summary>
    /// Frees the hijacker handle and zeroes the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void FreeHijackerHandle(HijackerHandle* slot) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        handle.Free();
        *(long*)slot = 0L;
    }

    /// <summary>
    /// Gives the destination its own new handle to the source's hijacker.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe HijackerHandle* AssignHijackerHandle(HijackerHandle* slot, HijackerHandle* source) {
        System.Runtime.InteropServices.GCHandle sourceHandle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)source));
        System.Runtime.InteropServices.GCHandle copy = System.Runtime.InteropServices.GCHandle.Alloc(sourceHandle.Target);
        *(long*)slot = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(copy);
        return slot;
    }

    /// <summary>
    /// Stores a new handle to the hijacker in the slot.
    /// </summary>
    internal static unsafe HijackerHandle* AssignHijackerHandle(HijackerHandle* slot, SOLLENIX.FrontEnd.Managed.MStreamHijacker hijacker) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.Alloc(hijacker);
        *(long*)slot = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(handle);
        return slot;
    }

    /// <summary>
    /// Returns the TextWriter held by the slot's handle.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.IO.TextWriter GetWriter(HijackerReleaseHandle* slot) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        return (System.IO.TextWriter)handle.Target;
    }

    /// <summary>
    /// Reads the slot exactly as GetWriter does; it also returns the TextWriter held by the slot's
    /// handle.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.IO.TextWriter GetWriterConst(HijackerReleaseHandle* slot) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        return (System.IO.TextWriter)handle.Target;
    }

    /// <summary>
    /// Frees the writer handle and zeroes the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void FreeWriterHandle(HijackerReleaseHandle* slot) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)slot));
        handle.Free();
        *(long*)slot = 0L;
    }

    /// <summary>
    /// Gives the destination its own new handle to the source's writer.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe HijackerReleaseHandle* AssignWriterHandle(HijackerReleaseHandle* slot, HijackerReleaseHandle* source) {
        System.Runtime.InteropServices.GCHandle sourceHandle = System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(*(long*)source));
        System.Runtime.InteropServices.GCHandle copy = System.Runtime.InteropServices.GCHandle.Alloc(sourceHandle.Target);
        *(long*)slot = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(copy);
        return slot;
    }

    /// <summary>
    /// Stores a new handle to the writer, which keeps the writer reachable until the handle is
    /// freed.
    /// </summary>
    internal static unsafe HijackerReleaseHandle* AssignWriterHandle(HijackerReleaseHandle* slot, System.IO.TextWriter writer) {
        System.Runtime.InteropServices.GCHandle handle = System.Runtime.InteropServices.GCHandle.Alloc(writer);
        *(long*)slot = (long)System.Runtime.InteropServices.GCHandle.ToIntPtr(handle);
        return slot;
    }
}
