// The managed halves of the quantity wrappers: what the native quantity constructors and
// destructors did (the native library can't be had). A quantity owns a native value and a unit
// slot of its own; its Unit wrapper shares that slot, so it follows the units that the operators,
// ReduceUnits and FlattenUnits give the quantity.
using System;

namespace Common.Units.Managed
{
  public partial class Int64QuantityBase
  {
    public Int64QuantityBase() : this(0, Unit.Unitless) {}

    public Int64QuantityBase(Unit unit) : this(0, unit) {}

    public unsafe Int64QuantityBase(long value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeInt64*)Module1.NativeNew((ulong)sizeof(units.NativeInt64));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeInt64));
      _guts = null;
    }
  }

  public partial class IntegerQuantityBase
  {
    public IntegerQuantityBase() : this(0, Unit.Unitless) {}

    public IntegerQuantityBase(Unit unit) : this(0, unit) {}

    public unsafe IntegerQuantityBase(int value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeInt32*)Module1.NativeNew((ulong)sizeof(units.NativeInt32));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeInt32));
      _guts = null;
    }
  }

  public partial class UInt16QuantityBase
  {
    public UInt16QuantityBase() : this(0, Unit.Unitless) {}

    public UInt16QuantityBase(Unit unit) : this(0, unit) {}

    public unsafe UInt16QuantityBase(ushort value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeUInt16*)Module1.NativeNew((ulong)sizeof(units.NativeUInt16));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeUInt16));
      _guts = null;
    }
  }

  public partial class UIntegerQuantityBase
  {
    public UIntegerQuantityBase() : this(0, Unit.Unitless) {}

    public UIntegerQuantityBase(Unit unit) : this(0, unit) {}

    public unsafe UIntegerQuantityBase(uint value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeUInt32*)Module1.NativeNew((ulong)sizeof(units.NativeUInt32));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeUInt32));
      _guts = null;
    }
  }

  public partial class UInt64QuantityBase
  {
    public UInt64QuantityBase() : this(0, Unit.Unitless) {}

    public UInt64QuantityBase(Unit unit) : this(0, unit) {}

    public unsafe UInt64QuantityBase(ulong value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeUInt64*)Module1.NativeNew((ulong)sizeof(units.NativeUInt64));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeUInt64));
      _guts = null;
    }
  }

  public partial class FloatQuantityBase
  {
    public FloatQuantityBase() : this(0, Unit.Unitless) {}

    public FloatQuantityBase(Unit unit) : this(0, unit) {}

    public unsafe FloatQuantityBase(float value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeFloat*)Module1.NativeNew((ulong)sizeof(units.NativeFloat));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeFloat));
      _guts = null;
    }
  }

  public partial class DoubleQuantityBase
  {
    public DoubleQuantityBase() : this(0, Unit.Unitless) {}

    public DoubleQuantityBase(Unit unit) : this(0, unit) {}

    public unsafe DoubleQuantityBase(double value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeDouble*)Module1.NativeNew((ulong)sizeof(units.NativeDouble));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeDouble));
      _guts = null;
    }
  }

  public partial class Int16QuantityBase
  {
    public Int16QuantityBase() : this(0, Unit.Unitless) {}

    public Int16QuantityBase(Unit unit) : this(0, unit) {}

    public unsafe Int16QuantityBase(short value, Unit unit)
    {
      if (ReferenceEquals(unit, null)) throw new ArgumentNullException("unit");
      _guts = (units.NativeInt16*)Module1.NativeNew((ulong)sizeof(units.NativeInt16));
      _guts->value = value;
      Module1.InitUnitSlot(&_guts->unit, unit.manifest());
      GC.KeepAlive(unit);
      _uWrap = new Unit(&_guts->unit);
    }

    /// <summary>Quantities equal under Equals have equal values, so the value alone gives the hash.</summary>
    public override int GetHashCode()
    {
      return Value.GetHashCode();
    }

    /// <summary>
    /// Frees the native value and drops this quantity's hold on its unit slot; the Unit wrapper
    /// keeps its own hold, so a reference to it stays usable.
    /// </summary>
    private unsafe void DestroyNative()
    {
      if (_guts == null) return;
      Module1.ReleaseUnitPtr(&_guts->unit);
      Module1.delete(_guts, (ulong)sizeof(units.NativeInt16));
      _guts = null;
    }
  }

}
