/*
 * Wraps native dimension, unit and quantity objects in disposable managed classes, with small
 * helpers that own unmanaged memory for one marshalling scope. Dimension and Unit each allocate
 * their own 16-byte native block in the constructor, fill it from the pointer they are given, and
 * free it in DestroyNative when Dispose runs. Their queries resolve the native object from that
 * block, call into Module1, and build managed strings from a character pointer plus a length. Each
 * quantity base keeps a native value pointer and a Unit wrapper; its derived class changes that
 * native value in place and hands back the same object. Calls that read a native pointer end with
 * GC.KeepAlive(this), and every wrapper may be used only until it is disposed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace vc.cppcli.modopts
{
    internal class ThisPointer
    {
    }
}

namespace msclr.interop
{
    internal class context_node_base
    {
        /// <summary>
        /// Static, so one value is shared by every subclass; it starts true when the type loads,
        /// and any write changes it for all of them.
        /// </summary>
        public static bool _Needs_Context = true;
    }

    /// <summary>
    /// Holds a raw sbyte pointer and passes it to Module1.FreeMarshalled on release; the disposing
    /// and non-disposing paths free the same pointer.
    /// </summary>
    internal class UnmanagedPointerOwner : context_node_base, IDisposable
    {
        private unsafe void ReleasePointer()
        {
            unsafe
            {
                Module1.FreeMarshalled(_ptr);
                // Keeps this object reachable until the native free has returned, so the runtime
                // cannot treat it as dead while its pointer is still in use.
                GC.KeepAlive(this);
            }
        }

        private unsafe void ReleasePointerOnFinalize()
        {
            unsafe
            {
                Module1.FreeMarshalled(_ptr);
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Both branches release _ptr; the disposing branch is the one the public Dispose reaches.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    ReleasePointer();
                    return;
                }
            }
            else
            {
                // finalizer
                ReleasePointerOnFinalize();
            }
        }

        /// <summary>
        /// Public entry point: releases through Dispose(true), then tells the GC not to finalize
        /// this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        private unsafe sbyte* _ptr;
    }

    internal class UnicodeStringMarshaler : context_node_base, IDisposable
    {
        /// <summary>
        /// Allocates a UTF-16 copy of _from_object in HGlobal memory and writes its address into
        /// the caller's char* slot. That address is valid only until this marshaler is disposed. A
        /// null string gives IntPtr.Zero, so the slot receives a null pointer.
        /// </summary>
        public unsafe UnicodeStringMarshaler(char** _to_object, String _from_object)
        {
            unsafe
            {
                var _mbstr = Marshal.StringToHGlobalUni(_from_object);

                _ip = _mbstr;
                *_to_object = (char*)_ip.ToPointer();

                GC.KeepAlive(this);
                return;
            }
        }

        /// <summary>
        /// Frees at most once: a zero handle skips FreeHGlobal, and _ip is reset to zero
        /// afterwards, so repeated calls do nothing.
        /// </summary>
        private void FreeBuffer()
        {
            if (_ip != IntPtr.Zero)
                Marshal.FreeHGlobal(_ip);
            _ip = IntPtr.Zero;

            GC.KeepAlive(this);
            return;
        }

        /// <summary>
        /// Both paths call FreeBuffer, and FreeBuffer can run more than once, so the buffer is
        /// released by whichever path runs first.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    FreeBuffer();
                    return;
                }
            }
            else
            {
                // finalizer
                FreeBuffer();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// HGlobal handle owned by this marshaler; zero means there is nothing to free.
        /// </summary>
        private IntPtr _ip;
    }

    /// <summary>
    /// Collects objects whose lifetime is bound to one marshalling scope and disposes them together
    /// when the context is disposed.
    /// </summary>
    internal class marshal_context : IDisposable
    {
        private void CleanUp()
        {
            {
                // Entries are visited in list order, and those that do not implement IDisposable
                // are skipped. The list is not cleared, so a second Dispose disposes every entry
                // again; UnicodeStringMarshaler tolerates that because FreeBuffer zeroes its
                // handle.
                if (_clean_up_list.Count > 0)
                {
                    foreach (object _reference in _clean_up_list)
                    {
                        IDisposable _disposable = _reference as IDisposable;
                        if (_disposable != null)
                        {
                            _disposable.Dispose();
                        }
                    }
                }

                GC.KeepAlive(this);
                return;
            }
        }

        /// <summary>
        /// Dispose(false) does nothing, so entries are released only by an explicit Dispose.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    CleanUp();
                    return;
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// The reference is readonly, but the field is internal, so any code in the assembly can
        /// add entries to the list.
        /// </summary>
        internal readonly LinkedList<object> _clean_up_list = new LinkedList<object>();
    }
}

namespace Common.Units.Managed
{
    [Serializable]
    public partial class Dimension : IEquatable<Dimension>, IDisposable
    {
        /// <summary>
        /// Returns the owned 16-byte block itself, not a copy; DestroyNative deletes that block, so
        /// the pointer must not be used after Dispose and callers must not free it.
        /// </summary>
        public unsafe std.DimensionPtr* manifest()
        {
            return _guts;
        }

        public unsafe string Name
        {
            get
            {
                unsafe
                {
                    std.wstring* name;
                    string result;
                    {
                        // Resolves the native dimension from the owned block, fetches its name,
                        // and builds the managed string from the character pointer and the length
                        // that TextChars and TextLength report.
                        name = Module1.DimensionName(Module1.NativeDimensionOf(_guts));
                        result = Module1.NewString(Module1.TextChars(name), Module1.TextLength(name));
                        GC.KeepAlive(this);
                        return result;
                    }
                }
            }
        }

        /// <summary>
        /// Forwards to the two-argument overload with false.
        /// </summary>
        public TextWriter StreamOut(TextWriter writer)
        {
            return StreamOut(writer, false);
        }

        /// <summary>
        /// Returns a new Dimension with its own native block; this wrapper keeps its original
        /// block, and the result has to be disposed separately.
        /// </summary>
        public unsafe Dimension Flatten()
        {
            Dimension result;
            {
                result = new Dimension(Module1.DimensionFlatten(Module1.NativeDimensionOf(_guts)));
                GC.KeepAlive(this);
                return result;
            }
        }

        public unsafe Dimension Reduce()
        {
            Dimension result;
            {
                // Same shape as Flatten but goes through DimensionReduce; each call allocates
                // another wrapper and another 16-byte block.
                result = new Dimension(Module1.DimensionReduce(Module1.NativeDimensionOf(_guts)));
                GC.KeepAlive(this);
                return result;
            }
        }

        public override unsafe string ToString()
        {
            std.wstring* text;
            string result;
            {
                text = Module1.DimensionToString(Module1.NativeDimensionOf(_guts));
                result = Module1.NewString(Module1.TextChars(text), Module1.TextLength(text));
                GC.KeepAlive(this);
                return result;
            }
        }

        public unsafe bool IsAtomic
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result;
                {
                    result = Module1.DimensionIsAtomic(Module1.NativeDimensionOf(_guts));
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        public unsafe bool IsCompound
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result;
                {
                    result = Module1.DimensionIsCompound(Module1.NativeDimensionOf(_guts));
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        /// <summary>
        /// Compares against a raw native pointer, which is passed to DimensionEqual as given with
        /// no null check.
        /// </summary>
        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(std.DimensionPtr* other)
        {
            bool result;
            {
                result = Module1.DimensionEqual(_guts, other);
                GC.KeepAlive(this);
                return result;
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(Dimension other)
        {
            bool result = false;
            // A null other returns false without touching native code; otherwise the two owned
            // blocks are compared.
            if (!ReferenceEquals(other, null))
            {
                if (Module1.DimensionEqual(_guts, other._guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Inequality(std.DimensionPtr* other)
        {
            bool result;
            {
                result = Module1.DimensionNotEqual(_guts, other);
                GC.KeepAlive(this);
                return result;
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Inequality(Dimension other)
        {
            // A null other counts as unequal and returns true before any native call, matching the
            // false that op_Equality gives for null.
            if (ReferenceEquals(other, null))
                return true;

            bool result;
            result = Module1.DimensionNotEqual(_guts, other._guts);
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// Exposed under the name IsSame. Unlike the equality methods, it passes the resolved
        /// native dimension for this but the raw block for other. It reads other._guts without a
        /// null check, so a null argument throws NullReferenceException.
        /// </summary>
        [IndexerName("IsSame")]
        public unsafe bool this[Dimension other]
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result;
                {
                    result = Module1.DimensionIsSame(Module1.NativeDimensionOf(_guts), other._guts);
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        public static Dimension Pow(Dimension u, int num, uint den)
        {
            // Forwards to the instance Pow of the partial class; a null u throws
            // NullReferenceException.
            return u.Pow(num, den);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool Equals(Dimension other)
        {
            bool result = false;
            if (!ReferenceEquals(other, null))
            {
                // Null returns false; here other's block is passed first, the reverse of the
                // argument order in op_Equality.
                if (Module1.DimensionEqual(other._guts, _guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object other)
        {
            // Any object that is not a Dimension becomes null through as, and so compares unequal.
            return Equals(other as Dimension);
        }

        public unsafe Dimension(std.DimensionPtr* d)
        {
            unsafe
            {
                std.DimensionPtr* guts;
                // Allocates a fresh 16-byte native block and fills it from d through
                // CopyDimensionPtr, so the wrapper owns a block distinct from d. d is neither
                // stored nor freed here. If NativeNew returns null, _guts stays null and every
                // later native call receives null.
                std.DimensionPtr* memory = (std.DimensionPtr*)Module1.NativeNew(16);

                if (memory != null)
                {
                    guts = Module1.CopyDimensionPtr(memory, d);
                }
                else
                {
                    guts = null;
                }

                _guts = guts;
                return;
            }
        }

        private unsafe void DestroyNative()
        {
            {
                // Releases only when the constructor obtained a block. _guts is cleared
                // afterwards, but the wrapper must still not be used after Dispose.
                std.DimensionPtr* guts = _guts;

                if (guts != null)
                {
                    // The contents are released through ReleaseDimensionPtr before delete returns
                    // the 16 bytes that NativeNew handed out; the reverse order would pass freed
                    // memory to the release call.
                    Module1.ReleaseDimensionPtr(guts);
                    Module1.delete(guts, 16);
                    _guts = null;
                }

                GC.KeepAlive(this);
                return;
            }
        }

        /// <summary>
        /// Only the disposing path releases the block; Dispose(false) does nothing.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    DestroyNative();
                    return;
                }
            }
        }

        public void Dispose()
        {
            // A second call does nothing, because DestroyNative checks _guts for null and clears
            // it after the first release.
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        private unsafe std.DimensionPtr* _guts;
        /// <summary>
        /// Built once when the type initializes and shared by every caller; disposing it clears
        /// _guts for every holder of the field.
        /// </summary>
        public static unsafe Dimension Dimensionless = new Dimension(Module1.Dimensionless());
    }

    [Serializable]
    public partial class Unit : IEquatable<Unit>, IDisposable
    {
        /// <summary>
        /// Same rule as Dimension.manifest: this is the owned block itself, valid only until
        /// Dispose.
        /// </summary>
        public unsafe std.UnitPtr* manifest()
        {
            return _guts;
        }

        public unsafe string Name
        {
            get
            {
                unsafe
                {
                    std.wstring* name;
                    string result;
                    {
                        name = Module1.UnitName(Module1.NativeUnitOf(_guts));
                        result = Module1.NewString(Module1.TextChars(name), Module1.TextLength(name));
                        GC.KeepAlive(this);
                        return result;
                    }
                }
            }
        }

        public unsafe string Abbreviation
        {
            get
            {
                unsafe
                {
                    std.wstring* abbreviation;
                    string result;
                    {
                        // Same conversion path as Name, through UnitAbbreviation; PluralName below
                        // follows it through UnitPluralName.
                        abbreviation = Module1.UnitAbbreviation(Module1.NativeUnitOf(_guts));
                        result = Module1.NewString(Module1.TextChars(abbreviation), Module1.TextLength(abbreviation));
                        GC.KeepAlive(this);
                        return result;
                    }
                }
            }
        }

        public unsafe string PluralName
        {
            get
            {
                unsafe
                {
                    std.wstring* pluralName;
                    string result;
                    {
                        pluralName = Module1.UnitPluralName(Module1.NativeUnitOf(_guts));
                        result = Module1.NewString(Module1.TextChars(pluralName), Module1.TextLength(pluralName));
                        GC.KeepAlive(this);
                        return result;
                    }
                }
            }
        }

        public unsafe Dimension Dimension
        {
            get
            {
                unsafe
                {
                    Dimension result;
                    {
                        // Each read builds a new Dimension with its own 16-byte block, so each
                        // result is a separate IDisposable and repeated reads never share a
                        // wrapper.
                        result = new Dimension(Module1.UnitDimension(Module1.NativeUnitOf(_guts)));
                        GC.KeepAlive(this);
                        return result;
                    }
                }
            }
        }

        public TextWriter StreamOut(TextWriter writer)
        {
            return StreamOut(writer, false);
        }

        public string ToUnitString()
        {
            // Forwards to the overload that takes a bool, with false.
            return ToUnitString(false);
        }

        public unsafe Unit Flatten()
        {
            Unit result;
            {
                // Returns a new Unit; this wrapper keeps its own block, and the result must be
                // disposed separately.
                result = new Unit(Module1.UnitFlatten(Module1.NativeUnitOf(_guts)));
                GC.KeepAlive(this);
                return result;
            }
        }

        public unsafe Unit Reduce()
        {
            Unit result;
            {
                result = new Unit(Module1.UnitReduce(Module1.NativeUnitOf(_guts)));
                GC.KeepAlive(this);
                return result;
            }
        }

        public override unsafe string ToString()
        {
            std.wstring* text;
            string result;
            {
                text = Module1.UnitToString(Module1.NativeUnitOf(_guts));
                result = Module1.NewString(Module1.TextChars(text), Module1.TextLength(text));
                GC.KeepAlive(this);
                return result;
            }
        }

        public unsafe uint NumDirectSubUnits()
        {
            uint result;
            {
                // A method, while TotalNumSubUnits below is a property; both resolve the native
                // unit first and then cast the native count to uint.
                result = (uint)Module1.UnitDirectSubUnitCount(Module1.NativeUnitOf(_guts));
                GC.KeepAlive(this);
                return result;
            }
        }

        public unsafe uint TotalNumSubUnits
        {
            get
            {
                uint result;
                {
                    result = (uint)Module1.UnitTotalSubUnitCount(Module1.NativeUnitOf(_guts));
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        public unsafe bool IsAtomic
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result;
                {
                    result = Module1.UnitIsAtomic(Module1.NativeUnitOf(_guts));
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        public unsafe bool IsCompound
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result;
                {
                    result = Module1.UnitIsCompound(Module1.NativeUnitOf(_guts));
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(std.UnitPtr* other)
        {
            bool result;
            {
                // Raw pointer compare with no null check on other.
                result = Module1.UnitEqual(_guts, other);
                GC.KeepAlive(this);
                return result;
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(Unit other)
        {
            bool result = false;
            if (!ReferenceEquals(other, null))
            {
                // A null other returns false without a native call.
                if (Module1.UnitEqual(_guts, other._guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Inequality(std.UnitPtr* other)
        {
            bool result;
            {
                result = Module1.UnitNotEqual(_guts, other);
                GC.KeepAlive(this);
                return result;
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Inequality(Unit other)
        {
            // A null other returns true before native code runs, the mirror of op_Equality.
            if (ReferenceEquals(other, null))
                return true;

            bool result;
            result = Module1.UnitNotEqual(_guts, other._guts);
            GC.KeepAlive(this);
            return result;
        }

        [IndexerName("IsSame")]
        public unsafe bool this[Unit other]
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result;
                {
                    // Passes the resolved native unit for this and the raw block for other; a null
                    // other throws NullReferenceException when other._guts is read.
                    result = Module1.UnitIsSame(Module1.NativeUnitOf(_guts), other._guts);
                    GC.KeepAlive(this);
                    return result;
                }
            }
        }

        public static Unit Pow(Unit u, int num, uint den)
        {
            // Forwards to the instance Pow; a null u throws NullReferenceException.
            return u.Pow(num, den);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool Equals(Unit other)
        {
            bool result = false;
            if (!ReferenceEquals(other, null))
            {
                // Null returns false; other's block is passed first here.
                if (Module1.UnitEqual(other._guts, _guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object other)
        {
            // A non-Unit argument becomes null through as and compares unequal.
            return Equals(other as Unit);
        }

        public unsafe Unit(std.UnitPtr* u)
        {
            unsafe
            {
                std.UnitPtr* guts;
                // Same allocation rule as the Dimension constructor: a fresh 16-byte block filled
                // by CopyUnitPtr, or a null _guts if NativeNew returns null.
                std.UnitPtr* memory = (std.UnitPtr*)Module1.NativeNew(16);

                if (memory != null)
                {
                    guts = Module1.CopyUnitPtr(memory, u);
                }
                else
                {
                    guts = null;
                }

                _guts = guts;
                return;
            }
        }

        private unsafe void DestroyNative()
        {
            {
                std.UnitPtr* guts = _guts;

                if (guts != null)
                {
                    // Release first, then delete, then clear the field, so a second Dispose skips
                    // both native calls.
                    Module1.ReleaseUnitPtr(guts);
                    Module1.delete(guts, 16);
                    _guts = null;
                }

                GC.KeepAlive(this);
                return;
            }
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    DestroyNative();
                    return;
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Protected, so derived classes can reach the native block directly.
        /// </summary>
        protected unsafe std.UnitPtr* _guts;
        /// <summary>
        /// A single instance built when the type initializes; disposing it affects every user of
        /// the field.
        /// </summary>
        public static unsafe Unit Unitless = new Unit(Module1.Unitless());
    }

    [Serializable]
    public partial class FloatQuantityBase : IEquatable<FloatQuantityBase>, IDisposable
    {
        /// <summary>
        /// Native value block that the value, comparison and arithmetic calls all work on.
        /// </summary>
        private unsafe units.NativeFloat* _guts;
        /// <summary>
        /// The Unit property returns this wrapper as it is, so every caller gets the same instance.
        /// </summary>
        private Unit _uWrap;

        public unsafe units.NativeFloat* manifest()
        {
            return _guts;
        }

        public Unit Unit
        {
            get
            {
                return _uWrap;
            }
        }

        public unsafe float Value
        {
            get
            {
                unsafe
                {
                    float value;
                    {
                        // Dereferences the float pointer returned by FloatValue at call time, so
                        // the result reflects any in-place arithmetic done since construction.
                        value = *(Module1.FloatValue(_guts));
                        GC.KeepAlive(this);
                        return value;
                    }
                }
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(FloatQuantityBase rhs)
        {
            bool result;
            // Reads rhs._guts without a null check, so a null rhs throws NullReferenceException;
            // the static == on FloatQuantity checks for null instead.
            result = Module1.FloatEqual(_guts, rhs._guts);
            GC.KeepAlive(this);
            return result;
        }

        public virtual string ToString(string valFmt)
        {
            string result;
            {
                float value = Value;
                Unit unit = _uWrap;
                // Formats the value with valFmt under the current culture, then adds a space and
                // the unit's text; for example 2.5f with F2 gives 2.50, a space, and the unit
                // string.
                result = value.ToString(valFmt) + " " + unit.ToString();
                GC.KeepAlive(this);
                return result;
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool Equals(FloatQuantityBase other)
        {
            bool result = false;
            if (!ReferenceEquals(other, null))
            {
                // Null returns false; otherwise the native comparison decides, with other's block
                // passed first.
                if (Module1.FloatEqual(other._guts, _guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object other)
        {
            return Equals(other as FloatQuantityBase);
        }

        /// <summary>
        /// Protected accessor the derived class uses for arithmetic; it returns the same pointer as
        /// manifest.
        /// </summary>
        protected unsafe units.NativeFloat* manifest_np()
        {
            return _guts;
        }

        /// <summary>
        /// Empty; the derived call_down hides it and forwards here.
        /// </summary>
        protected void call_down()
        {
        }

        /// <summary>
        /// Only the disposing path calls DestroyNative(); Dispose(false) does nothing.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    DestroyNative();
                    return;
                }
            }
        }

        public void Dispose()
        {
            // Runs the disposing path, then suppresses finalization for this object.
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }

    /// <summary>
    /// Adds in-place unit reduction and compound arithmetic to the float base; each operation
    /// changes the native block of this or of its left operand instead of producing a new quantity.
    /// </summary>
    [Serializable]
    public class FloatQuantity : FloatQuantityBase
    {
        public unsafe FloatQuantity ReduceUnits()
        {
            // Works in place and returns this, so calls can be chained; unlike Unit.Reduce, no new
            // wrapper is created.
            Module1.FloatReduceUnits(manifest_np());
            GC.KeepAlive(this);
            return this;
        }

        public unsafe FloatQuantity FlattenUnits()
        {
            // Same in-place pattern as ReduceUnits, through FloatFlattenUnits.
            Module1.FloatFlattenUnits(manifest_np());
            GC.KeepAlive(this);
            return this;
        }

        /// <summary>
        /// A null operand compares equal only to another null, without reaching native code.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(FloatQuantity lhs, FloatQuantity rhs)
        {
            if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
                return ReferenceEquals(lhs, rhs);
            return Module1.FloatEqual(lhs.manifest_np(), rhs.manifest_np());
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator !=(FloatQuantity lhs, FloatQuantity rhs)
        {
            if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
                return !ReferenceEquals(lhs, rhs);
            // The exact negation of the native equality, so for any pair of operands == and !=
            // give opposite results.
            return !Module1.FloatEqual(lhs.manifest_np(), rhs.manifest_np());
        }

        /// <summary>
        /// Static and marked SpecialName under the compound-assignment name. It changes lhs's
        /// native block and returns that same lhs object. A null operand throws
        /// NullReferenceException when manifest_np is called on it.
        /// </summary>
        [SpecialName]
        public static unsafe FloatQuantity op_MultiplicationAssignment(FloatQuantity lhs, FloatQuantity rhs)
        {
            Module1.FloatMultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe FloatQuantity op_DivisionAssignment(FloatQuantity lhs, FloatQuantity rhs)
        {
            // Same pattern as op_MultiplicationAssignment, through FloatDivideAssign; lhs is
            // returned as is.
            Module1.FloatDivideAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe FloatQuantity op_AdditionAssignment(FloatQuantity lhs, FloatQuantity rhs)
        {
            // Same pattern, through FloatAddAssign.
            Module1.FloatAddAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe FloatQuantity op_SubtractionAssignment(FloatQuantity lhs, FloatQuantity rhs)
        {
            // Same pattern, through FloatSubtractAssign.
            Module1.FloatSubtractAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        /// <summary>
        /// new hides the base method rather than overriding it; a call through a FloatQuantityBase
        /// reference reaches the empty base version directly.
        /// </summary>
        protected new void call_down()
        {
            base.call_down();
        }

        /// <summary>
        /// Chains to the base constructor that takes only a unit.
        /// </summary>
        public FloatQuantity(Unit unit)
            : base(unit)
        {
        }

        public FloatQuantity()
        {
        }

        /// <summary>
        /// Chains to the base constructor that takes a value and a unit.
        /// </summary>
        public FloatQuantity(float value, Unit unit)
            : base(value, unit)
        {
        }

        static FloatQuantity()
        {
        }
    }

    [Serializable]
    public partial class DoubleQuantityBase : IEquatable<DoubleQuantityBase>, IDisposable
    {
        /// <summary>
        /// Same layout as FloatQuantityBase, with a double value behind the pointer.
        /// </summary>
        private unsafe units.NativeDouble* _guts;
        private Unit _uWrap;

        public unsafe units.NativeDouble* manifest()
        {
            return _guts;
        }

        public Unit Unit
        {
            get
            {
                return _uWrap;
            }
        }

        public unsafe double Value
        {
            get
            {
                unsafe
                {
                    double value;
                    {
                        // Reads the current double through DoubleValue on every access.
                        value = *(Module1.DoubleValue(_guts));
                        GC.KeepAlive(this);
                        return value;
                    }
                }
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(DoubleQuantityBase rhs)
        {
            bool result;
            // A null rhs throws NullReferenceException when rhs._guts is read.
            result = Module1.DoubleEqual(_guts, rhs._guts);
            GC.KeepAlive(this);
            return result;
        }

        public virtual string ToString(string valFmt)
        {
            string result;
            {
                double value = Value;
                Unit unit = _uWrap;
                // Example: 3.14159 with F1 gives 3.1, then a space and the unit text; the decimal
                // separator follows the current culture.
                result = value.ToString(valFmt) + " " + unit.ToString();
                GC.KeepAlive(this);
                return result;
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool Equals(DoubleQuantityBase other)
        {
            bool result = false;
            if (!ReferenceEquals(other, null))
            {
                // Null returns false; other's block is passed first.
                if (Module1.DoubleEqual(other._guts, _guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object other)
        {
            // A non-DoubleQuantityBase argument becomes null through as and compares unequal.
            return Equals(other as DoubleQuantityBase);
        }

        protected unsafe units.NativeDouble* manifest_np()
        {
            return _guts;
        }

        protected void call_down()
        {
        }

        /// <summary>
        /// Only the disposing path calls DestroyNative(); Dispose(false) does nothing.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    DestroyNative();
                    return;
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }

    /// <summary>
    /// Double counterpart of FloatQuantity; the same in-place rules apply to every operation.
    /// </summary>
    [Serializable]
    public class DoubleQuantity : DoubleQuantityBase
    {
        public unsafe DoubleQuantity ReduceUnits()
        {
            // Changes the native block and returns this rather than a new quantity.
            Module1.DoubleReduceUnits(manifest_np());
            GC.KeepAlive(this);
            return this;
        }

        public unsafe DoubleQuantity FlattenUnits()
        {
            Module1.DoubleFlattenUnits(manifest_np());
            GC.KeepAlive(this);
            return this;
        }

        /// <summary>
        /// A null operand compares equal only to another null, without reaching native code.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(DoubleQuantity lhs, DoubleQuantity rhs)
        {
            // Two nulls compare equal; one null against a live quantity does not, and no native
            // call is made.
            if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
                return ReferenceEquals(lhs, rhs);
            return Module1.DoubleEqual(lhs.manifest_np(), rhs.manifest_np());
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator !=(DoubleQuantity lhs, DoubleQuantity rhs)
        {
            if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
                return !ReferenceEquals(lhs, rhs);
            return !Module1.DoubleEqual(lhs.manifest_np(), rhs.manifest_np());
        }

        [SpecialName]
        public static unsafe DoubleQuantity op_MultiplicationAssignment(DoubleQuantity lhs, DoubleQuantity rhs)
        {
            // Callers get back the same lhs reference, so the returned object and lhs are one
            // object whose native value has changed.
            Module1.DoubleMultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe DoubleQuantity op_DivisionAssignment(DoubleQuantity lhs, DoubleQuantity rhs)
        {
            // Same pattern, through DoubleDivideAssign.
            Module1.DoubleDivideAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe DoubleQuantity op_AdditionAssignment(DoubleQuantity lhs, DoubleQuantity rhs)
        {
            Module1.DoubleAddAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe DoubleQuantity op_SubtractionAssignment(DoubleQuantity lhs, DoubleQuantity rhs)
        {
            Module1.DoubleSubtractAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        /// <summary>
        /// Hides the base call_down and forwards to the empty base method.
        /// </summary>
        protected new void call_down()
        {
            base.call_down();
        }

        public DoubleQuantity(Unit unit)
            : base(unit)
        {
        }

        public DoubleQuantity()
        {
        }

        /// <summary>
        /// Chains to the base constructor that takes a value and a unit.
        /// </summary>
        public DoubleQuantity(double value, Unit unit)
            : base(value, unit)
        {
        }

        static DoubleQuantity()
        {
        }
    }

    [Serializable]
    public partial class Int16QuantityBase : IEquatable<Int16QuantityBase>, IDisposable
    {
        /// <summary>
        /// Native block for a 16-bit value; Value therefore always lies between -32768 and 32767.
        /// </summary>
        private unsafe units.NativeInt16* _guts;
        private Unit _uWrap;

        public unsafe units.NativeInt16* manifest()
        {
            return _guts;
        }

        public Unit Unit
        {
            get
            {
                return _uWrap;
            }
        }

        public unsafe short Value
        {
            get
            {
                unsafe
                {
                    short value;
                    {
                        // Reads the current short through Int16Value on every access.
                        value = *(Module1.Int16Value(_guts));
                        GC.KeepAlive(this);
                        return value;
                    }
                }
            }
        }

        [SpecialName]
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool op_Equality(Int16QuantityBase rhs)
        {
            bool result;
            // A null rhs throws NullReferenceException when rhs._guts is read.
            result = Module1.Int16Equal(_guts, rhs._guts);
            GC.KeepAlive(this);
            return result;
        }

        public virtual string ToString(string valFmt)
        {
            string result;
            {
                short value = Value;
                Unit unit = _uWrap;
                // Example: 42 with D4 gives 0042, then a space and the unit text.
                result = value.ToString(valFmt) + " " + unit.ToString();
                GC.KeepAlive(this);
                return result;
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool Equals(Int16QuantityBase other)
        {
            bool result = false;
            if (!ReferenceEquals(other, null))
            {
                // Null returns false; otherwise the native comparison decides.
                if (Module1.Int16Equal(other._guts, _guts))
                {
                    result = true;
                }
            }

            GC.KeepAlive(this);
            return result;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Equals(object other)
        {
            return Equals(other as Int16QuantityBase);
        }

        protected unsafe units.NativeInt16* manifest_np()
        {
            return _guts;
        }

        protected void call_down()
        {
        }

        /// <summary>
        /// Only the disposing path calls DestroyNative(); Dispose(false) does nothing.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // destructor
                {
                    DestroyNative();
                    return;
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }

    [Serializable]
    public class Int16Quantity : Int16QuantityBase
    {
        public unsafe Int16Quantity ReduceUnits()
        {
            // Changes the native block and returns this for chaining.
            Module1.Int16ReduceUnits(manifest_np());
            GC.KeepAlive(this);
            return this;
        }

        public unsafe Int16Quantity FlattenUnits()
        {
            Module1.Int16FlattenUnits(manifest_np());
            GC.KeepAlive(this);
            return this;
        }

        /// <summary>
        /// A null operand compares equal only to another null, without reaching native code.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(Int16Quantity lhs, Int16Quantity rhs)
        {
            if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
                return ReferenceEquals(lhs, rhs);
            return Module1.Int16Equal(lhs.manifest_np(), rhs.manifest_np());
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator !=(Int16Quantity lhs, Int16Quantity rhs)
        {
            if (ReferenceEquals(lhs, null) || ReferenceEquals(rhs, null))
                return !ReferenceEquals(lhs, rhs);
            // The negation of Int16Equal, so == and != always disagree for the same pair.
            return !Module1.Int16Equal(lhs.manifest_np(), rhs.manifest_np());
        }

        [SpecialName]
        public static unsafe Int16Quantity op_MultiplicationAssignment(Int16Quantity lhs, Int16Quantity rhs)
        {
            // Changes lhs's native block and returns lhs; a null operand throws
            // NullReferenceException.
            Module1.Int16MultiplyAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe Int16Quantity op_DivisionAssignment(Int16Quantity lhs, Int16Quantity rhs)
        {
            // Same pattern, through Int16DivideAssign.
            Module1.Int16DivideAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe Int16Quantity op_AdditionAssignment(Int16Quantity lhs, Int16Quantity rhs)
        {
            Module1.Int16AddAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        [SpecialName]
        public static unsafe Int16Quantity op_SubtractionAssignment(Int16Quantity lhs, Int16Quantity rhs)
        {
            Module1.Int16SubtractAssign(lhs.manifest_np(), rhs.manifest_np());
            return lhs;
        }

        /// <summary>
        /// Hides the base call_down and forwards to the empty base method.
        /// </summary>
        protected new void call_down()
        {
            base.call_down();
        }

        public Int16Quantity(Unit unit)
            : base(unit)
        {
        }

        public Int16Quantity()
        {
        }

        /// <summary>
        /// Chains to the base constructor that takes a short value and a unit.
        /// </summary>
        public Int16Quantity(short value, Unit unit)
            : base(value, unit)
        {
        }

        static Int16Quantity()
        {
        }
    }
}
