/*
 * Adds unit reduction, null-aware equality and compound arithmetic to the unsigned 64-bit
 * quantity. Every member passes the pointers from manifest_np to a Module1 UInt64 function.
 * ReduceUnits and FlattenUnits return this, and the compound operators return lhs, so none of them
 * creates a new object. This class declares no fields, so all state sits in the base object's
 * native storage.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public class UInt64Quantity : UInt64QuantityBase
  {
    /// <summary>
    /// Only the pointer goes to native code, so the change lands on this instance, which is
    /// returned for chaining.
    /// </summary>
    public unsafe UInt64Quantity ReduceUnits()
    {
      Module1.UInt64ReduceUnits(manifest_np());
      // Keeps this alive past the native call so the pointer it handed out stays valid throughout.
      GC.KeepAlive(this);
      return this;
    }

    public unsafe UInt64Quantity FlattenUnits()
    {
      Module1.UInt64FlattenUnits(manifest_np());
      GC.KeepAlive(this);
      return this;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator ==(UInt64Quantity lhs, UInt64Quantity rhs)
    {
      // A null operand compares equal only to another null.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return ReferenceEquals(lhs, rhs);
      return Module1.UInt64Equal(lhs.manifest_np(), rhs.manifest_np());
    }
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator !=(UInt64Quantity lhs, UInt64Quantity rhs)
    {
      // ReferenceEquals avoids re-entering this overload; the result mirrors ==, so two nulls give
      // false and one null gives true.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return !ReferenceEquals(lhs, rhs);
      return Module1.UInt64Equal(lhs.manifest_np(), rhs.manifest_np()) == false;
    }
    [SpecialName]
    public static unsafe UInt64Quantity op_MultiplicationAssignment(UInt64Quantity lhs, UInt64Quantity rhs)
    {
      Module1.UInt64MultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UInt64Quantity op_DivisionAssignment(UInt64Quantity lhs, UInt64Quantity rhs)
    {
      // lhs is returned as the same instance after native code works on both pointers; a null
      // operand throws in manifest_np first.
      Module1.UInt64DivideAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UInt64Quantity op_AdditionAssignment(UInt64Quantity lhs, UInt64Quantity rhs)
    {
      Module1.UInt64AddAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UInt64Quantity op_SubtractionAssignment(UInt64Quantity lhs, UInt64Quantity rhs)
    {
      Module1.UInt64SubtractAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }

    /// <summary>
    /// Shadows the non-virtual base method, so the static type picks which one runs; both reach the
    /// empty base body.
    /// </summary>
    protected new void call_down()
    {
      base.call_down();
    }
    public UInt64Quantity(Unit unit) : base(unit) {}
    public UInt64Quantity() : base() {} // default
    #region Constructors
    public UInt64Quantity(ulong value, Unit unit) : base(value, unit) {}
    #endregion
  }
} // namespace Common.Units.Managed
