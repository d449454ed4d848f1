/*
 * Adds unit reduction, null-aware equality and compound arithmetic to the signed 64-bit quantity.
 * Each operation passes the pointers from manifest_np to a Module1 function. The unit methods
 * return this and the compound operators return lhs, so none of them allocates a new quantity. The
 * class has no fields, so all its state lives in the base object's native storage.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public class Int64Quantity : Int64QuantityBase
  {
    /// <summary>
    /// Only the pointer crosses to native code and this is returned, so calls chain on one object,
    /// e.g. q.ReduceUnits().FlattenUnits().
    /// </summary>
    public unsafe Int64Quantity ReduceUnits()
    {
      Module1.Int64ReduceUnits(manifest_np());
      // Keeps this reachable until the native call returns, so the collector cannot reclaim the
      // object while its pointer is in use.
      GC.KeepAlive(this);
      return this;
    }

    public unsafe Int64Quantity FlattenUnits()
    {
      Module1.Int64FlattenUnits(manifest_np());
      GC.KeepAlive(this);
      return this;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator ==(Int64Quantity lhs, Int64Quantity rhs)
    {
      // A null operand compares equal only to another null; otherwise both native objects are compared.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return ReferenceEquals(lhs, rhs);
      return Module1.Int64Equal(lhs.manifest_np(), rhs.manifest_np());
    }
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator !=(Int64Quantity lhs, Int64Quantity rhs)
    {
      // ReferenceEquals is used because == null here would re-enter this overload; the result is
      // always the negation of operator ==.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return !ReferenceEquals(lhs, rhs);
      return Module1.Int64Equal(lhs.manifest_np(), rhs.manifest_np()) == false;
    }
    [SpecialName]
    public static unsafe Int64Quantity op_MultiplicationAssignment(Int64Quantity lhs, Int64Quantity rhs)
    {
      // Both operands go to native code by pointer and lhs itself comes back, not a copy; a null
      // operand throws NullReferenceException in manifest_np before native code runs.
      Module1.Int64MultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe Int64Quantity op_DivisionAssignment(Int64Quantity lhs, Int64Quantity rhs)
    {
      Module1.Int64DivideAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe Int64Quantity op_AdditionAssignment(Int64Quantity lhs, Int64Quantity rhs)
    {
      Module1.Int64AddAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe Int64Quantity op_SubtractionAssignment(Int64Quantity lhs, Int64Quantity rhs)
    {
      Module1.Int64SubtractAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }

    /// <summary>
    /// Hides the base method rather than overriding it, so the static type picks which one runs;
    /// both end in the empty base body.
    /// </summary>
    protected new void call_down()
    {
      base.call_down();
    }
    public Int64Quantity(Unit unit) : base(unit) {}
    public Int64Quantity() : base() {} // default
    #region Constructors
    public Int64Quantity(long value, Unit unit) : base(value, unit) {}
    #endregion
  }
} // namespace Common.Units.Managed
