/*
 * Declares what a managed evaluator must provide: Evaluate for a DesignVector batch or for one
 * MDesign, each with a list of MDesign injections, plus flags for batch evaluation and design
 * injection.
 */
using StringList = System.Collections.Generic.List<string>;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// The mandatory interface to be implemented by managed evaluators.
    /// </summary>
    unsafe public interface MEvaluationFunctor
    {
        /// <summary>
        /// Every bool in this interface is marshalled as a single byte (U1) rather than the default
        /// four-byte Win32 BOOL.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool Evaluate(DesignVector designs,
                      System.Collections.Generic.List<MDesign> injections
                      );

        [return: MarshalAs(UnmanagedType.U1)]
        bool Evaluate(MDesign des,
                      System.Collections.Generic.List<MDesign> injections
                      );

        [return: MarshalAs(UnmanagedType.U1)]
        bool IsBatchEvaluator();

        [return: MarshalAs(UnmanagedType.U1)]
        bool MayInjectDesigns();
    }
}
