/*
 * Adds unit reduction, null-aware equality and compound arithmetic to the unsigned 16-bit
 * quantity. Each member passes pointers from manifest_np to a Module1 UInt16 function. The unit
 * methods return this and the compound operators return lhs, so no member here allocates a new
 * quantity. With no fields of its own, the class keeps all state in the base object's native
 * storage.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public class UInt16Quantity : UInt16QuantityBase
  {
    /// <summary>
    /// Works on this object's pointer in place and returns this, so calls can be chained.
    /// </summary>
    public unsafe UInt16Quantity ReduceUnits()
    {
      Module1.UInt16ReduceUnits(manifest_np());
      // Keeps this reachable until native code returns, so the object cannot be reclaimed while
      // its pointer is in use.
      GC.KeepAlive(this);
      return this;
    }

    public unsafe UInt16Quantity FlattenUnits()
    {
      Module1.UInt16FlattenUnits(manifest_np());
      GC.KeepAlive(this);
      return this;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator ==(UInt16Quantity lhs, UInt16Quantity rhs)
    {
      // A null operand compares equal only to another null.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return ReferenceEquals(lhs, rhs);
      return Module1.UInt16Equal(lhs.manifest_np(), rhs.manifest_np());
    }
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator !=(UInt16Quantity lhs, UInt16Quantity rhs)
    {
      // Uses ReferenceEquals so the null test cannot call this overload again; the answer is
      // always the negation of ==.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return !ReferenceEquals(lhs, rhs);
      return Module1.UInt16Equal(lhs.manifest_np(), rhs.manifest_np()) == false;
    }
    [SpecialName]
    public static unsafe UInt16Quantity op_MultiplicationAssignment(UInt16Quantity lhs, UInt16Quantity rhs)
    {
      Module1.UInt16MultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UInt16Quantity op_DivisionAssignment(UInt16Quantity lhs, UInt16Quantity rhs)
    {
      // Native code gets both pointers and lhs itself is handed back, not a copy; a null operand
      // throws in manifest_np before any native call.
      Module1.UInt16DivideAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UInt16Quantity op_AdditionAssignment(UInt16Quantity lhs, UInt16Quantity rhs)
    {
      Module1.UInt16AddAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UInt16Quantity op_SubtractionAssignment(UInt16Quantity lhs, UInt16Quantity rhs)
    {
      Module1.UInt16SubtractAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }

    /// <summary>
    /// Hides the non-virtual base method, so the static type decides which runs; both end in the
    /// empty base body.
    /// </summary>
    protected new void call_down()
    {
      base.call_down();
    }
    public UInt16Quantity(Unit unit) : base(unit) {}
    public UInt16Quantity() : base() {} // default
    #region Constructors
    public UInt16Quantity(ushort value, Unit unit) : base(value, unit) {}
    #endregion
  }
} // namespace Common.Units.Managed
