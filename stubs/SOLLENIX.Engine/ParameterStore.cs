// Stand-in for the native engine's parameter database: named, typed parameters (integral,
// short, double, size type, boolean, string, and vectors and matrices of them) from which the
// engine reads the settings of a run. Manifest gives the native handle the front end passes on.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;

namespace SOLLENIX.Engine
{
    public sealed unsafe class ParameterStore : IDisposable
    {
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>(StringComparer.Ordinal);
        private SOLLENIX.Utilities.ParameterDatabase* _native;

        /// <summary>True if the tag holds a value of type T.</summary>
        public bool Has<T>(string tag)
        {
            object v;
            lock (_values) return tag != null && _values.TryGetValue(tag, out v) && v is T;
        }

        /// <summary>The value of type T under the tag; throws if there is none.</summary>
        public T Get<T>(string tag)
        {
            object v;
            lock (_values)
            {
                if (tag != null && _values.TryGetValue(tag, out v) && v is T) return (T)v;
            }
            throw new KeyNotFoundException("The parameter database holds no " + typeof(T).Name + " parameter \"" + tag + "\".");
        }

        /// <summary>Stores the value under the tag, replacing any earlier one; false for an empty tag.</summary>
        public bool Add<T>(string tag, T value)
        {
            if (string.IsNullOrEmpty(tag)) return false;
            lock (_values) _values[tag] = value;
            return true;
        }

        /// <summary>Any numeric parameter under the tag as a double, or the default.</summary>
        public double Number(string tag, double def)
        {
            object v;
            lock (_values)
            {
                if (tag == null || !_values.TryGetValue(tag, out v)) return def;
            }
            if (v is double || v is int || v is short || v is ulong) return Convert.ToDouble(v, CultureInfo.InvariantCulture);
            return def;
        }

        /// <summary>Any non-negative numeric parameter under the tag as a count, or the default.</summary>
        public ulong Count(string tag, ulong def)
        {
            double d = Number(tag, double.NaN);
            if (double.IsNaN(d) || d < 0) return def;
            return d >= ulong.MaxValue ? ulong.MaxValue : (ulong)d;
        }

        public string Text(string tag, string def)
        {
            return Has<string>(tag) ? Get<string>(tag) : def;
        }

        public bool Flag(string tag, bool def)
        {
            return Has<bool>(tag) ? Get<bool>(tag) : def;
        }

        /// <summary>The native database that stands for this store. Its handle is weak, so it does
        /// not keep the store alive; it is freed by Dispose or when the store is collected.</summary>
        public SOLLENIX.Utilities.ParameterDatabase* Manifest()
        {
            lock (_values)
            {
                if (_native == null)
                {
                    _native = (SOLLENIX.Utilities.ParameterDatabase*)Marshal.AllocHGlobal(sizeof(SOLLENIX.Utilities.ParameterDatabase));
                    _native->StoreSlot = (long)GCHandle.ToIntPtr(GCHandle.Alloc(this, GCHandleType.Weak));
                }
                return _native;
            }
        }

        /// <summary>The store a native database stands for.</summary>
        public static ParameterStore FromNative(SOLLENIX.Utilities.ParameterDatabase* db)
        {
            if (db == null || db->StoreSlot == 0L) throw new ArgumentException("The native parameter database is empty.");
            ParameterStore store = (ParameterStore)GCHandle.FromIntPtr(new IntPtr(db->StoreSlot)).Target;
            if (store == null) throw new ObjectDisposedException(nameof(ParameterStore));
            return store;
        }

        public void Dispose()
        {
            lock (_values) Release();
            GC.SuppressFinalize(this);
        }

        ~ParameterStore()
        {
            Release();
        }

        private void Release()
        {
            if (_native == null) return;
            GCHandle.FromIntPtr(new IntPtr(_native->StoreSlot)).Free();
            Marshal.FreeHGlobal((IntPtr)_native);
            _native = null;
        }
    }
}
