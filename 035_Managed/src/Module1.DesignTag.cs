using System;

internal partial class Module1 {
    /// <summary>
    /// The handle of the tag a native design keeps in its first slot. An empty slot gives an
    /// unallocated handle, which ReleaseDesignHandle leaves alone.
    /// </summary>
    internal static unsafe System.Runtime.InteropServices.GCHandle GetDesignTagHandle(SOLLENIX.Utilities.Design* des) {
        long slot = des->TagSlot;
        return slot == 0L ? default(System.Runtime.InteropServices.GCHandle)
                          : System.Runtime.InteropServices.GCHandle.FromIntPtr(new IntPtr(slot));
    }
}
