/*
 * Adds unit reduction, null-aware equality and compound arithmetic to the signed 32-bit quantity.
 * Every member hands the pointers from manifest_np to a Module1 Int32 function. ReduceUnits and
 * FlattenUnits return this, and the compound operators return lhs, so results are existing
 * objects, not new ones. No fields are declared here; the native object behind the base pointer
 * carries all state.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public class IntegerQuantity : IntegerQuantityBase
  {
    /// <summary>
    /// The native call gets only the pointer, so the change stays on this instance, which is
    /// returned for chaining.
    /// </summary>
    public unsafe IntegerQuantity ReduceUnits()
    {
      Module1.Int32ReduceUnits(manifest_np());
      // Holds this alive past the native call so its pointer stays valid for the whole call.
      GC.KeepAlive(this);
      return this;
    }

    public unsafe IntegerQuantity FlattenUnits()
    {
      Module1.Int32FlattenUnits(manifest_np());
      GC.KeepAlive(this);
      return this;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator ==(IntegerQuantity lhs, IntegerQuantity rhs)
    {
      // A null on either side compares by reference, so two nulls are equal and one null is
      // unequal.
      if ((object)lhs == null || (object)rhs == null)
        return (object)lhs == (object)rhs;
      return Module1.Int32Equal(lhs.manifest_np(), rhs.manifest_np());
    }
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator !=(IntegerQuantity lhs, IntegerQuantity rhs)
    {
      // Casting to object forces reference comparison and avoids recursing into this operator; the
      // outcome mirrors ==, e.g. one null operand gives true.
      if ((object)lhs == null || (object)rhs == null)
        return (object)lhs != (object)rhs;
      return Module1.Int32Equal(lhs.manifest_np(), rhs.manifest_np()) == false;
    }
    [SpecialName]
    public static unsafe IntegerQuantity op_MultiplicationAssignment(IntegerQuantity lhs, IntegerQuantity rhs)
    {
      // lhs is returned as the same instance after native code works on both pointers; a null
      // operand fails in manifest_np first.
      Module1.Int32MultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe IntegerQuantity op_DivisionAssignment(IntegerQuantity lhs, IntegerQuantity rhs)
    {
      Module1.Int32DivideAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe IntegerQuantity op_AdditionAssignment(IntegerQuantity lhs, IntegerQuantity rhs)
    {
      Module1.Int32AddAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe IntegerQuantity op_SubtractionAssignment(IntegerQuantity lhs, IntegerQuantity rhs)
    {
      Module1.Int32SubtractAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }

    /// <summary>
    /// Shadows the non-virtual base method, so which one runs depends on the static type; both
    /// reach the empty base body.
    /// </summary>
    protected new void call_down()
    {
      base.call_down();
    }
    public IntegerQuantity(Unit unit) : base(unit) {}
    public IntegerQuantity() : base() {} // default
    #region Constructors
    public IntegerQuantity(int value, Unit unit) : base(value, unit) {}
    #endregion
  }
} // namespace Common.Units.Managed
