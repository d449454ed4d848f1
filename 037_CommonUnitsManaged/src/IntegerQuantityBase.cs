/*
 * Owns a pointer to a native signed 32-bit quantity alongside a managed Unit. Value, equality
 * checks and formatting go through Module1 calls on that pointer, and Dispose releases the native
 * object. Subclasses use manifest_np to reach the same pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Common.Units.Managed
{
  [Serializable]
  public partial class IntegerQuantityBase : IEquatable<IntegerQuantityBase>, IDisposable
  {
    private unsafe units.NativeInt32* _guts;
    public unsafe units.NativeInt32* manifest() { return _guts; }
    private Unit _uWrap;
    public Unit Unit { get { return _uWrap; } }
        /// <summary>
        /// The int is read through the pointer from Int32Value and stored before KeepAlive, so this
        /// stays reachable until the read ends.
        /// </summary>
        public  unsafe int Value  { get { int tmp = (*Module1.Int32Value(_guts)); GC.KeepAlive(this); return tmp; } }
    [SpecialName]
    [return: MarshalAs(UnmanagedType.U1)]
    public  unsafe bool op_Equality(IntegerQuantityBase rhs) { bool tmp = Module1.Int32Equal(_guts,rhs._guts); GC.KeepAlive(this); return tmp; }
    
    public virtual string ToString(string valFmt)
    {
      int value = (this).Value;Unit unit=(this)._uWrap;
      // Formats the number with valFmt, then appends a space and the unit; e.g. -5 with "D3" gives
      // "-005 " and the unit text.
      string tmp = value.ToString(valFmt) + " " + unit.ToString();
      GC.KeepAlive(this);
      return tmp;
    }
  
    [return: MarshalAs(UnmanagedType.U1)]
    public virtual unsafe bool Equals(IntegerQuantityBase other)
    {
      // A null other returns false straight away; otherwise native code compares the two pointers.
      bool tmp = (ReferenceEquals(other,null) == false) &&
        Module1.Int32Equal(other._guts,_guts);
      GC.KeepAlive(this);
      return tmp;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object other)
    {
      return Equals( other as IntegerQuantityBase );
    }
    
    protected unsafe units.NativeInt32* manifest_np()
    {
      return _guts;
    }
    protected void call_down()
    {}

    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      // Only the explicit path, where disposing is true, destroys native state; false does
      // nothing.
      if( disposing ) DestroyNative();
    }

    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
      GC.KeepAlive( this );
    }
  } // class IntegerQuantityBase
} // namespace Common.Units.Managed
