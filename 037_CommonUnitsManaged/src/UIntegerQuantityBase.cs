/*
 * Owns a pointer to a native unsigned 32-bit quantity plus a managed Unit. Value, equality and
 * formatting read through that pointer with Module1 calls, and Dispose tears the native object
 * down. Derived classes use manifest_np to reach the same pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public partial class UIntegerQuantityBase : IEquatable<UIntegerQuantityBase>, IDisposable
  {
    private unsafe units.NativeUInt32* _guts;
    public unsafe units.NativeUInt32* manifest() { return _guts; }
    private Unit _uWrap;
    public Unit Unit { get { return _uWrap; } }
        /// <summary>
        /// Copies the uint from the pointer UInt32Value returns before KeepAlive, so the read ends
        /// while this is still reachable.
        /// </summary>
        public  unsafe uint Value  { get { uint tmp = (*Module1.UInt32Value(_guts)); GC.KeepAlive(this); return tmp; } }
    [SpecialName]
    [return: MarshalAs(UnmanagedType.U1)]
    public  unsafe bool op_Equality(UIntegerQuantityBase rhs) { bool tmp = Module1.UInt32Equal(_guts,rhs._guts); GC.KeepAlive(this); return tmp; }
    
    public virtual string ToString(string valFmt)
    {
      uint value = (this).Value;Unit unit=(this)._uWrap;
      // Formats the number with valFmt, then a space and the unit; e.g. 12 with "D4" gives "0012 "
      // followed by unit.ToString().
      string tmp = value.ToString(valFmt) + " " + unit.ToString();
      GC.KeepAlive(this);
      return tmp;
    }
  
    [return: MarshalAs(UnmanagedType.U1)]
    public virtual unsafe bool Equals(UIntegerQuantityBase other)
    {
      // Short-circuits so a null other returns false without any native call.
      bool tmp = (ReferenceEquals(other,null) == false) &&
        Module1.UInt32Equal(other._guts,_guts);
      GC.KeepAlive(this);
      return tmp;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object other)
    {
      return Equals( other as UIntegerQuantityBase );
    }
    
    protected unsafe units.NativeUInt32* manifest_np()
    {
      return _guts;
    }
    protected void call_down()
    {}

    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      // Native state is destroyed only when disposing is true; a false call does nothing here.
      if( disposing ) DestroyNative();
    }

    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
      GC.KeepAlive( this );
    }
  } // class UIntegerQuantityBase
} // namespace Common.Units.Managed
