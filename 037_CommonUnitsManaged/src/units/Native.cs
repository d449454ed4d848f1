// Managed stand-in for the native layouts that the C++/CLI wrappers hold through pointers
// (the unit library's quantities, and the std::shared_ptr / std::string the wrappers pass
// around). The native library can't be had; these plain unsafe structs take its place and
// Module1 works on them.
using System;

namespace Common.Units.Managed.std
{
  /// <summary>
  /// Shared handle to a dimension (stands in for std::shared_ptr): copies share one block and
  /// its reference count.
  /// </summary>
  public unsafe struct DimensionPtr
  {
    internal units.NativeDimension* ptr;
    internal IntPtr reserved;
  }

  /// <summary>Shared handle to a unit (stands in for std::shared_ptr).</summary>
  public unsafe struct UnitPtr
  {
    internal units.NativeUnit* ptr;
    internal IntPtr reserved;
  }

  /// <summary>Text handed out by Module1 (stands in for std::wstring): UTF-16 chars and count.</summary>
  internal unsafe struct wstring
  {
    internal char* data;
    internal ulong size;
    internal ulong capacity;
  }
}

namespace Common.Units.Managed.units
{
  /// <summary>Shared block behind std.DimensionPtr: a GC handle to the dimension's node and a reference count.</summary>
  internal struct NativeDimension
  {
    internal IntPtr node;
    internal int refs;
  }

  /// <summary>
  /// Shared block behind std.UnitPtr. A quantity's unit block is its own, so the quantity's operators
  /// can change the node it holds and the quantity's Unit wrapper, which shares the block, follows.
  /// </summary>
  internal struct NativeUnit
  {
    internal IntPtr node;
    internal int refs;
  }

  /// <summary>Native signed 64-bit quantity: a value and its unit.</summary>
  public struct NativeInt64 { internal long value; internal std.UnitPtr unit; }
  /// <summary>Native signed 32-bit quantity.</summary>
  public struct NativeInt32 { internal int value; internal std.UnitPtr unit; }
  /// <summary>Native unsigned 16-bit quantity.</summary>
  public struct NativeUInt16 { internal ushort value; internal std.UnitPtr unit; }
  /// <summary>Native unsigned 32-bit quantity.</summary>
  public struct NativeUInt32 { internal uint value; internal std.UnitPtr unit; }
  /// <summary>Native unsigned 64-bit quantity.</summary>
  public struct NativeUInt64 { internal ulong value; internal std.UnitPtr unit; }
  /// <summary>Native float quantity.</summary>
  public struct NativeFloat { internal float value; internal std.UnitPtr unit; }
  /// <summary>Native double quantity.</summary>
  public struct NativeDouble { internal double value; internal std.UnitPtr unit; }
  /// <summary>Native signed 16-bit quantity.</summary>
  public struct NativeInt16 { internal short value; internal std.UnitPtr unit; }
}
