/*
 * Owns a pointer to a native signed 64-bit quantity and pairs it with a managed Unit. Value,
 * equality and formatting all read through that pointer with Module1 calls, and Dispose tears the
 * native object down. Derived classes reach the same pointer through manifest_np.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public partial class Int64QuantityBase : IEquatable<Int64QuantityBase>, IDisposable
  {
    private unsafe units.NativeInt64* _guts;
    public unsafe units.NativeInt64* manifest() { return _guts; }
    private Unit _uWrap;
    public Unit Unit { get { return _uWrap; } }
        /// <summary>
        /// Copies the long out of the pointer that Int64Value returns before KeepAlive, so the read
        /// completes while this is still reachable.
        /// </summary>
        public  unsafe long Value  { get { long tmp = (*Module1.Int64Value(_guts)); GC.KeepAlive(this); return tmp; } }
    [SpecialName]
    [return: MarshalAs(UnmanagedType.U1)]
    public  unsafe bool op_Equality(Int64QuantityBase rhs) { bool tmp = Module1.Int64Equal(_guts,rhs._guts); GC.KeepAlive(this); return tmp; }
    
    public virtual string ToString(string valFmt)
    {
      long value = (this).Value;Unit unit=(this)._uWrap;
      // The number is formatted with valFmt, then a space and the unit text; e.g. 42 with "D4"
      // gives "0042 " followed by unit.ToString().
      string tmp = value.ToString(valFmt) + " " + unit.ToString();
      GC.KeepAlive(this);
      return tmp;
    }
  
    [return: MarshalAs(UnmanagedType.U1)]
    public virtual unsafe bool Equals(Int64QuantityBase other)
    {
      // Short-circuits, so a null other yields false with no native call.
      bool tmp = (ReferenceEquals(other,null) == false) &&
        Module1.Int64Equal(other._guts,_guts);
      GC.KeepAlive(this);
      return tmp;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object other)
    {
      return Equals( other as Int64QuantityBase );
    }
    
    protected unsafe units.NativeInt64* manifest_np()
    {
      return _guts;
    }
    protected void call_down()
    {}

    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      // Native teardown happens only when disposing is true; a false call does nothing here.
      if( disposing ) DestroyNative();
    }

    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
      GC.KeepAlive( this );
    }
  } // class Int64QuantityBase
} // namespace Common.Units.Managed
