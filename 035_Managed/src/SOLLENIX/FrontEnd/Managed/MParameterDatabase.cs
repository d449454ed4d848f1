/*
 * Defines the contract for a disposable managed parameter store that stands for a native
 * SOLLENIX.Utilities.ParameterDatabase, which Manifest hands out as a raw pointer. Parameters are
 * keyed by a string tag and grouped by type: scalars (int, short, double, a size type carried as
 * UInt64, bool) and composites (string, double and int vectors, a double matrix, a string vector).
 * Each type has a Has query and a Get accessor, and all types except short also have an Add
 * method.
 */
using StringList = System.Collections.Generic.List<string>;
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// The mandatory interface to be implemented by managed parameter databases
    /// that wish to be usable in the SOLLENIX.FrontEnd.
    /// </summary>
    unsafe public interface MParameterDatabase : System.IDisposable
    {
        /// <summary>
        /// Method that returns the pointer to the ParameterDatabase that this
        /// object represents.
        /// </summary>
        SOLLENIX.Utilities.ParameterDatabase* Manifest();

        /////////////////////////////
        #region Introspection Methods
        /////////////////////////////

        [return: MarshalAs(UnmanagedType.U1)]
        bool HasIntegralParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasShortParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasDoubleParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasSizeTypeParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasBooleanParam(string tag);

        /// <summary>
        /// The queries from here on cover the string and the container types, paired with the
        /// container getters and adders below.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasStringParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasDoubleVectorParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasIntVectorParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasDoubleMatrixParam(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool HasStringVectorParam(string tag);

        /// <summary>
        /// Each getter matches a Has query above; the interface does not state what a getter
        /// returns or throws for a tag that is absent, so a caller can check with the matching
        /// query first.
        /// </summary>
        int GetIntegral(string tag);
        short GetShort(string tag);
        double GetDouble(string tag);
        /// <summary>
        /// The size type is exposed as an unsigned 64-bit value, so it never carries a negative
        /// number.
        /// </summary>
        UInt64 GetSizeType(string tag);
        [return: MarshalAs(UnmanagedType.U1)]
        bool GetBoolean(string tag);
        string GetString(string tag);
        DoubleVector GetDoubleVector(string tag);
        IntVector GetIntVector(string tag);
        DoubleMatrix GetDoubleMatrix(string tag);
        StringVector GetStringVector(string tag);

        ///////////////////////////////
        #endregion Introspection Methods
        ///////////////////////////////

        ////////////////////////////
        #region Mutation Methods
        ////////////////////////////

        [return: MarshalAs(UnmanagedType.U1)]
        bool AddIntegralParam(string tag, int value);
        /// <summary>
        /// Each Add method reports its outcome as a one-byte bool; the interface does not define
        /// when it returns false, for example on a tag that already exists.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddDoubleParam(string tag, double value);
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddSizeTypeParam(string tag, UInt64 value);
        /// <summary>
        /// Here the value parameter is also marshalled as one byte, not only the return value.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddBooleanParam(string tag, [MarshalAs(UnmanagedType.U1)] bool value);
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddStringParam(string tag, string value);
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddDoubleVectorParam(string tag, DoubleVector value);
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddIntVectorParam(string tag, IntVector value);
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddDoubleMatrixParam(string tag, DoubleMatrix value);
        [return: MarshalAs(UnmanagedType.U1)]
        bool AddStringVectorParam(string tag, StringVector value);

        //////////////////////////////
        #endregion Mutation Methods
        //////////////////////////////
    }
}
