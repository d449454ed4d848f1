// Stands in for the small native types the C++/CLI wrappers of MDT.PRM name: the placement-new
// tags the compiler emits for each source unit, the marshalling buffer of msclr, the managed
// handle slot (gcroot) of a custom distribution, and the standard-library path and file stream
// of the main-file maker. Each is a plain unsafe struct holding what the native object holds.
using System.Runtime.InteropServices;

/// <summary>The placement-new tag of the shared source unit.</summary>
internal static class CommonUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the overload-duration source unit.</summary>
internal static class OverloadDurationUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the spilled-energy source unit.</summary>
internal static class EnergySpilledUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the renewable-penetration source unit.</summary>
internal static class PenetrationUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the spinning-reserve source unit.</summary>
internal static class SpinningReserveUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the diesel-efficiency source unit.</summary>
internal static class DieselEfficiencyUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the diesel-fuel source unit.</summary>
internal static class DieselFuelUnit { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the silent-watch source unit.</summary>
internal static class PlacementTagsA { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>The placement-new tag of the evaluator source unit.</summary>
internal static class PlacementTagsB { [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct __clr_placement_new_t { } }

/// <summary>
/// A managed handle slot (gcroot): the GCHandle of the managed object, as a 64-bit value; zero
/// when it holds nothing.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct gcroot { public long handle; }

namespace msclr.interop.details
{
    /// <summary>The buffer marshal_as fills: the pointer to its characters.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal unsafe struct AllocationHandle { public sbyte* _ptr; }
}

namespace MDT.PRM.std
{
    /// <summary>
    /// A std::filesystem::path (32 bytes): its wide string storage. Kept out of a namespace
    /// named std, which would clash with the Visual Basic callers' "Imports Std = System".
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct path { public NativeLayouts.CharStorage _Text; }

    /// <summary>A std::ofstream: the GCHandle slot of the managed writer it writes through.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct ofstream { public long writer; }
}
