// Stands in for the native slots that hold managed handles (gcroot) inside the C++/CLI objects of
// Common.Distributions: each is 8 bytes holding a GCHandle, filled and read by Module1 (AllocAt,
// HandleAt, FreeAt in Module1.cs).
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct LogRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct LogEntryRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct ScalarDistributionRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct BernoulliRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct BinomialRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct BinomialBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CauchyRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CauchyBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct ExponentialRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct ExponentialBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct FixedRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct GammaRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct GammaBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct LogNormalRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct LogNormalBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct NormalRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct NormalBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct PoissonRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct PoissonBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TriangularRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TriangularBaseRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct UniformRoot { private long _handle; }
[StructLayout(LayoutKind.Sequential, Size = 8)] internal struct UniformBaseRoot { private long _handle; }

/// <summary>
/// The native error manager that the distributions' error policies report to. Its log handle sits
/// first, so it can be read through the LogRoot layout (Module1.SetManagerLog); the last logged
/// entry and the current behavior follow.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct ErrorManager
{
    /// <summary>What a reported error does: pass the proposed value on, log it, or throw.</summary>
    public enum Behavior
    {
        Ignore = 0,
        Log = 1,
        Throw = 2
    }

    public LogRoot log;
    public LogEntryRoot lastEntry;
    public Behavior behavior;
}
