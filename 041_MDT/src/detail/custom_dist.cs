/*
 * An eight-byte struct whose storage is torn down as a gcroot when destroyed.
 */
using System.Runtime.InteropServices;

namespace detail
{
    [StructLayout(LayoutKind.Sequential, Size = 8)]
    internal struct custom_dist
    {
        private long _value;

        // destructor
        public static unsafe void destroy(custom_dist* dist)
        {
            // The pointer is cast to gcroot in place, so the struct's own storage is destroyed.
            Module1.DestroyGcroot((gcroot*)dist);
        }
    }
}
