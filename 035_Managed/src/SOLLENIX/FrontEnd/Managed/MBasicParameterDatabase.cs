/*
 * Keeps typed, named parameters for an algorithm run in one ParameterStore, with each Add, Has and
 * Get family passing the store a fixed CLR type. Adds turn null into empty values and vector types
 * into plain arrays, and getters wrap arrays in new vector objects. MAlgorithmConfig fills this
 * database, and MDriver builds the run's ParameterStore from the Manifest pointer.
 */
using System;
using System.Linq;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// The parameter database of an algorithm configuration: named, typed parameters kept in the
    /// engine's store. Adding a parameter replaces any earlier one of the same name; a getter
    /// throws if the name holds no parameter of its type (ask the matching Has method first).
    /// </summary>
    public unsafe class MBasicParameterDatabase : MParameterDatabase
    {
        /// <summary>
        /// This is the only state: every member reads or writes it, and Dispose releases it.
        /// </summary>
        private readonly ParameterStore _store = new ParameterStore();

        /// <summary>
        /// MDriver.InitializeAlgorithm passes this pointer to ParameterStore.FromNative to get the
        /// run's parameters.
        /// </summary>
        public SOLLENIX.Utilities.ParameterDatabase* Manifest() { return _store.Manifest(); }

        /// <summary>
        /// Each check asks the store by the type given here: integral is int, size type is ulong,
        /// vectors are arrays, and a matrix is an array of row arrays.
        /// </summary>
        public bool HasIntegralParam(string tag) { return _store.Has<int>(tag); }
        public bool HasShortParam(string tag) { return _store.Has<short>(tag); }
        public bool HasDoubleParam(string tag) { return _store.Has<double>(tag); }
        public bool HasSizeTypeParam(string tag) { return _store.Has<ulong>(tag); }
        public bool HasBooleanParam(string tag) { return _store.Has<bool>(tag); }
        public bool HasStringParam(string tag) { return _store.Has<string>(tag); }
        public bool HasDoubleVectorParam(string tag) { return _store.Has<double[]>(tag); }
        public bool HasIntVectorParam(string tag) { return _store.Has<int[]>(tag); }
        public bool HasDoubleMatrixParam(string tag) { return _store.Has<double[][]>(tag); }
        public bool HasStringVectorParam(string tag) { return _store.Has<string[]>(tag); }

        public int GetIntegral(string tag) { return _store.Get<int>(tag); }
        public short GetShort(string tag) { return _store.Get<short>(tag); }
        public double GetDouble(string tag) { return _store.Get<double>(tag); }
        public ulong GetSizeType(string tag) { return _store.Get<ulong>(tag); }
        public bool GetBoolean(string tag) { return _store.Get<bool>(tag); }
        public string GetString(string tag) { return _store.Get<string>(tag); }
        public DoubleVector GetDoubleVector(string tag) { return new DoubleVector(_store.Get<double[]>(tag)); }
        public IntVector GetIntVector(string tag) { return new IntVector(_store.Get<int[]>(tag)); }

        public DoubleMatrix GetDoubleMatrix(string tag)
        {
            // Each stored row array comes back as its own new DoubleVector.
            return new DoubleMatrix(_store.Get<double[][]>(tag).Select(r => new DoubleVector(r)));
        }

        public StringVector GetStringVector(string tag) { return new StringVector(_store.Get<string[]>(tag)); }

        public bool AddIntegralParam(string tag, int value) { return _store.Add(tag, value); }
        public bool AddDoubleParam(string tag, double value) { return _store.Add(tag, value); }
        public bool AddSizeTypeParam(string tag, ulong value) { return _store.Add(tag, value); }
        public bool AddBooleanParam(string tag, bool value) { return _store.Add(tag, value); }
        /// <summary>
        /// Null is stored as the empty string, so GetString then returns "" rather than null.
        /// </summary>
        public bool AddStringParam(string tag, string value) { return _store.Add(tag, value ?? string.Empty); }

        public bool AddDoubleVectorParam(string tag, DoubleVector value)
        {
            // A null vector is stored as a zero-length array, so GetDoubleVector later wraps an
            // empty array.
            return _store.Add(tag, value == null ? new double[0] : value.ToArray());
        }

        public bool AddIntVectorParam(string tag, IntVector value)
        {
            return _store.Add(tag, value == null ? new int[0] : value.ToArray());
        }

        public bool AddDoubleMatrixParam(string tag, DoubleMatrix value)
        {
            // A null matrix becomes zero rows and each null row an empty row; for example, rows
            // [1, 2] and null are stored as {{1, 2}, {}}.
            return _store.Add(tag, value == null ? new double[0][] : value.Select(r => r == null ? new double[0] : r.ToArray()).ToArray());
        }

        public bool AddStringVectorParam(string tag, StringVector value)
        {
            return _store.Add(tag, value == null ? new string[0] : value.ToArray());
        }

        /// <summary>
        /// Disposes the store that this object created and keeps private.
        /// </summary>
        public void Dispose()
        {
            _store.Dispose();
        }
    }
}
