/*
 * Adds unit reduction, null-aware equality and compound arithmetic to the unsigned 32-bit
 * quantity. Each member hands pointers from manifest_np to a Module1 UInt32 function. The unit
 * methods return this and the compound operators return lhs, so none of them allocates a new
 * quantity. The class declares no fields; its state is the native object behind the base pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public class UIntegerQuantity : UIntegerQuantityBase
  {
    /// <summary>
    /// Works through this object's pointer in place and returns this, so calls chain on one
    /// instance.
    /// </summary>
    public unsafe UIntegerQuantity ReduceUnits()
    {
      Module1.UInt32ReduceUnits(manifest_np());
      // Holds this reachable until the native call returns, so the object cannot be collected
      // while its pointer is in use.
      GC.KeepAlive(this);
      return this;
    }

    public unsafe UIntegerQuantity FlattenUnits()
    {
      Module1.UInt32FlattenUnits(manifest_np());
      GC.KeepAlive(this);
      return this;
    }
    
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator ==(UIntegerQuantity lhs, UIntegerQuantity rhs)
    {
      // A null operand compares equal only to another null.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return ReferenceEquals(lhs, rhs);
      return Module1.UInt32Equal(lhs.manifest_np(), rhs.manifest_np());
    }
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool operator !=(UIntegerQuantity lhs, UIntegerQuantity rhs)
    {
      // ReferenceEquals keeps the null test from calling this overload again; the result is always
      // the negation of ==.
      if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
        return !ReferenceEquals(lhs, rhs);
      return Module1.UInt32Equal(lhs.manifest_np(), rhs.manifest_np()) == false;
    }
    [SpecialName]
    public static unsafe UIntegerQuantity op_MultiplicationAssignment(UIntegerQuantity lhs, UIntegerQuantity rhs)
    {
      Module1.UInt32MultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UIntegerQuantity op_DivisionAssignment(UIntegerQuantity lhs, UIntegerQuantity rhs)
    {
      // Both pointers go to native code and lhs itself is returned, not a copy; a null operand
      // throws in manifest_np before native code runs.
      Module1.UInt32DivideAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UIntegerQuantity op_AdditionAssignment(UIntegerQuantity lhs, UIntegerQuantity rhs)
    {
      Module1.UInt32AddAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }
    [SpecialName]
    public static unsafe UIntegerQuantity op_SubtractionAssignment(UIntegerQuantity lhs, UIntegerQuantity rhs)
    {
      Module1.UInt32SubtractAssign(lhs.manifest_np(), rhs.manifest_np());
      return lhs;
    }

    /// <summary>
    /// Hides rather than overrides the non-virtual base method, so the static type decides which
    /// runs; both end in the empty base body.
    /// </summary>
    protected new void call_down()
    {
      base.call_down();
    }
    public UIntegerQuantity(Unit unit) : base(unit) {}
    public UIntegerQuantity() : base() {} // default
    #region Constructors
    public UIntegerQuantity(uint value, Unit unit) : base(value, unit) {}
    #endregion
  }
} // namespace Common.Units.Managed
