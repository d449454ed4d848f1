/*
 * Owns a pointer to a native unsigned 16-bit quantity plus a managed Unit. Value, equality and
 * formatting read through the pointer with Module1 calls, and Dispose destroys the native object.
 * Derived classes reach the same pointer through manifest_np.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public partial class UInt16QuantityBase : IEquatable<UInt16QuantityBase>, IDisposable
  {
    private unsafe units.NativeUInt16* _guts;
    public unsafe units.NativeUInt16* manifest() { return _guts; }
    private Unit _uWrap;
    public Unit Unit { get { return _uWrap; } }
        /// <summary>
        /// Copies the ushort from the pointer that UInt16Value returns before KeepAlive, so the
        /// read finishes while this is reachable.
        /// </summary>
        public  unsafe ushort Value  { get { ushort tmp = (*Module1.UInt16Value(_guts)); GC.KeepAlive(this); return tmp; } }
    [SpecialName]
    [return: MarshalAs(UnmanagedType.U1)]
    public  unsafe bool op_Equality(UInt16QuantityBase rhs) { bool tmp = Module1.UInt16Equal(_guts,rhs._guts); GC.KeepAlive(this); return tmp; }
    
    public virtual string ToString(string valFmt)
    {
      ushort value = (this).Value;Unit unit=(this)._uWrap;
      // Formats the number with valFmt, then a space and the unit; e.g. 7 with "D3" gives "007 "
      // followed by unit.ToString().
      string tmp = value.ToString(valFmt) + " " + unit.ToString();
      GC.KeepAlive(this);
      return tmp;
    }
  
    [return: MarshalAs(UnmanagedType.U1)]
    public virtual unsafe bool Equals(UInt16QuantityBase other)
    {
      // Short-circuits on a null other, giving false with no native call.
      bool tmp = (ReferenceEquals(other,null) == false) &&
        Module1.UInt16Equal(other._guts,_guts);
      GC.KeepAlive(this);
      return tmp;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object other)
    {
      return Equals( other as UInt16QuantityBase );
    }
    
    protected unsafe units.NativeUInt16* manifest_np()
    {
      return _guts;
    }
    protected void call_down()
    {}

    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      // Native state is destroyed only when disposing is true; a false call leaves it alone.
      if( disposing ) DestroyNative();
    }

    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
      GC.KeepAlive( this );
    }
  } // class UInt16QuantityBase
} // namespace Common.Units.Managed
