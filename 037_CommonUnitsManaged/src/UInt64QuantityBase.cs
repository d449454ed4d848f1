/*
 * Owns a pointer to a native unsigned 64-bit quantity together with a managed Unit. Value,
 * equality and formatting go through Module1 calls on that pointer, and Dispose releases the
 * native object. Subclasses reach the same pointer through manifest_np.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public partial class UInt64QuantityBase : IEquatable<UInt64QuantityBase>, IDisposable
  {
    private unsafe units.NativeUInt64* _guts;
    public unsafe units.NativeUInt64* manifest() { return _guts; }
    private Unit _uWrap;
    public Unit Unit { get { return _uWrap; } }
        /// <summary>
        /// The ulong is copied from the pointer UInt64Value returns before KeepAlive, so this stays
        /// reachable until the read completes.
        /// </summary>
        public  unsafe ulong Value  { get { ulong tmp = (*Module1.UInt64Value(_guts)); GC.KeepAlive(this); return tmp; } }
    [SpecialName]
    [return: MarshalAs(UnmanagedType.U1)]
    public  unsafe bool op_Equality(UInt64QuantityBase rhs) { bool tmp = Module1.UInt64Equal(_guts,rhs._guts); GC.KeepAlive(this); return tmp; }
    
    public virtual string ToString(string valFmt)
    {
      ulong value = (this).Value;Unit unit=(this)._uWrap;
      // Formats the number with valFmt, then a space and the unit text; e.g. 255 with "X" gives
      // "FF " followed by unit.ToString().
      string tmp = value.ToString(valFmt) + " " + unit.ToString();
      GC.KeepAlive(this);
      return tmp;
    }
  
    [return: MarshalAs(UnmanagedType.U1)]
    public virtual unsafe bool Equals(UInt64QuantityBase other)
    {
      // A null other yields false at once; otherwise native code compares the two pointers.
      bool tmp = (ReferenceEquals(other,null) == false) &&
        Module1.UInt64Equal(other._guts,_guts);
      GC.KeepAlive(this);
      return tmp;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object other)
    {
      return Equals( other as UInt64QuantityBase );
    }
    
    protected unsafe units.NativeUInt64* manifest_np()
    {
      return _guts;
    }
    protected void call_down()
    {}

    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      // Native teardown happens only on the explicit path where disposing is true.
      if( disposing ) DestroyNative();
    }

    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
      GC.KeepAlive( this );
    }
  } // class UInt64QuantityBase
} // namespace Common.Units.Managed
