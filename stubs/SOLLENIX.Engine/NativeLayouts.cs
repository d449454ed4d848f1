// Stand-in for the native memory layouts that the optimizer front end shares with its native
// engine and the C++ standard library: a stream buffer, the handle slots that keep managed
// objects alive behind native code, a design, an evaluator and a parameter database. Each holds
// a GCHandle (as a 64-bit value) in its first slot, as the front end's Module1 reads them.

namespace SOLLENIX.Engine.StandardLibrary
{
    /// <summary>A native stream buffer (of the C++ namespace std); its first slot holds a handle
    /// to its owner. It is not declared in a namespace named std, because Visual Basic files that
    /// alias "Std" would clash with one; the front end reaches it through a "std" using alias.</summary>
    public struct basic_streambuf { public long Slot; }
}

/// <summary>A slot holding a handle to a managed evaluator.</summary>
public struct EvaluatorHandle { public long Slot; }

/// <summary>A slot holding a handle to a managed delegate.</summary>
public struct TieBlock { public long Slot; }

/// <summary>A slot holding a handle to a managed stream hijacker.</summary>
public struct HijackerHandle { public long Slot; }

/// <summary>A slot holding a handle to the writer a hijacker releases its text to.</summary>
public struct HijackerReleaseHandle { public long Slot; }

namespace SOLLENIX.Algorithms
{
    /// <summary>The native evaluator base; its first slot holds a handle to its owner.</summary>
    public struct GeneticAlgorithmEvaluator { public long Slot; }
}

namespace SOLLENIX.Utilities
{
    /// <summary>A native design; its first slot holds the handle of the design's tag.</summary>
    public struct Design { public long TagSlot; }

    /// <summary>A native parameter database; its first slot holds a handle to the store.</summary>
    public struct ParameterDatabase { public long StoreSlot; }
}

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>The native evaluator of the front end: the engine's evaluator plus the slot
    /// of the managed evaluator it calls.</summary>
    public struct BaseEvaluator
    {
        public SOLLENIX.Algorithms.GeneticAlgorithmEvaluator Base;
        public EvaluatorHandle Evaluator;
    }

    /// <summary>The native stream buffer that sends a standard stream to a managed writer.</summary>
    public struct StreamHijacker
    {
        public SOLLENIX.Engine.StandardLibrary.basic_streambuf Buffer;
        public HijackerHandle Owner;
        public HijackerReleaseHandle Writer;
    }

    namespace detail
    {
        /// <summary>Ties a message-board predicate to a managed delegate.</summary>
        public struct PredicateTie { public TieBlock Tie; }

        /// <summary>Ties a message-board callback to a managed delegate.</summary>
        public struct CallbackTie { public TieBlock Tie; }
    }
}
