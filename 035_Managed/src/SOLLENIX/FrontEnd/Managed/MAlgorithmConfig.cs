using System;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// The configuration of one algorithm run: its type, the evaluator, and a parameter database
    /// that holds the operator names set here together with every other setting (population size,
    /// rates, limits, seed, ...). The names set here are stored in that database, so they can be
    /// read back from it (e.g. "method.initialization_type").
    /// </summary>
    public class MAlgorithmConfig
    {
        public const byte Debug = LogLevel.Debug;
        public const byte Verbose = LogLevel.Verbose;
        public const byte Normal = LogLevel.Normal;
        public const byte Quiet = LogLevel.Quiet;
        public const byte Fatal = LogLevel.Fatal;
        public const byte Silent = LogLevel.Silent;
        public const byte Default = LogLevel.Default;

        /// <summary>A multi-objective or a single-objective genetic algorithm.</summary>
        public enum AlgType { MOGA, SOGA }

        /// <summary>What the engine does on a fatal error: end the process or throw.</summary>
        public enum FatalBehavior { ABORT, THROW }

        private readonly MEvaluator _evaluator;
        private readonly MBasicParameterDatabase _pdb = new MBasicParameterDatabase();
        private AlgType _type = AlgType.MOGA;

        public MAlgorithmConfig(MEvaluator evaluator)
        {
            _evaluator = evaluator ?? throw new ArgumentNullException(nameof(evaluator));
        }

        internal MEvaluator Evaluator { get { return _evaluator; } }
        internal AlgType Type { get { return _type; } }

        public MParameterDatabase GetParameterDB() { return _pdb; }

        public bool SetAlgorithmType(AlgType type) { _type = type; return true; }
        public bool SetAlgorithmName(string name) { return _pdb.AddStringParam(ParameterKeys.AlgorithmName, name); }
        /// <summary>The run's own log file; empty for the global log.</summary>
        public bool SetLoggingFilename(string filename) { return _pdb.AddStringParam(ParameterKeys.LogFile, filename); }
        public bool SetDefaultLoggingLevel(byte level) { return _pdb.AddIntegralParam(ParameterKeys.LogLevel, level); }
        public bool SetConvergerName(string name) { return _pdb.AddStringParam(ParameterKeys.Converger, name); }
        public bool SetCrosserName(string name) { return _pdb.AddStringParam(ParameterKeys.Crosser, name); }
        public bool SetInitializerName(string name) { return _pdb.AddStringParam(ParameterKeys.Initializer, name); }
        public bool SetMainLoopName(string name) { return _pdb.AddStringParam(ParameterKeys.MainLoop, name); }
        public bool SetMutatorName(string name) { return _pdb.AddStringParam(ParameterKeys.Mutator, name); }
        public bool SetFitnessAssessorName(string name) { return _pdb.AddStringParam(ParameterKeys.FitnessAssessor, name); }
        public bool SetSelectorName(string name) { return _pdb.AddStringParam(ParameterKeys.Selector, name); }
        public bool SetNichePressureApplicatorName(string name) { return _pdb.AddStringParam(ParameterKeys.Nicher, name); }
        public bool SetPostProcessorName(string name) { return _pdb.AddStringParam(ParameterKeys.PostProcessor, name); }
    }
}
