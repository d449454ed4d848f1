using System;
using System.IO;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// Runs genetic algorithms on one problem: InitializeAlgorithm builds and evaluates the first
    /// population, PerformNextIteration performs one generation at a time until it returns false
    /// (converged), and FinalizeAlgorithm ends the run and returns its final solutions. The shared
    /// members reach the engine's global state: the random seed and the global log.
    /// </summary>
    public class MDriver
    {
        private readonly MProblemConfig _problem;

        public MDriver(MProblemConfig probConfig)
        {
            _problem = probConfig ?? throw new ArgumentNullException(nameof(probConfig));
        }

        public unsafe MGeneticAlgorithm InitializeAlgorithm(MAlgorithmConfig algConfig)
        {
            if (algConfig == null) throw new ArgumentNullException(nameof(algConfig));
            ParameterStore parameters = ParameterStore.FromNative(algConfig.GetParameterDB().Manifest());
            AlgorithmType type = algConfig.Type == MAlgorithmConfig.AlgType.SOGA ? AlgorithmType.SOGA : AlgorithmType.MOGA;
            GeneticAlgorithm ga = new GeneticAlgorithm(_problem.Problem, parameters, type, algConfig.Evaluator);
            ga.Initialize();
            return new MGeneticAlgorithm(ga, algConfig);
        }

        /// <summary>Performs one generation; returns false once the algorithm has converged.</summary>
        public bool PerformNextIteration(MGeneticAlgorithm theGA)
        {
            if (theGA == null) throw new ArgumentNullException(nameof(theGA));
            return theGA.Native.NextGeneration();
        }

        /// <summary>Ends the run and returns its final solutions (none for an algorithm that never
        /// got set up). If the configuration asks for it ("method.print_final_data"), they are
        /// also written to the final data file.</summary>
        public SolutionVector FinalizeAlgorithm(MGeneticAlgorithm theGA)
        {
            if (theGA == null) return new SolutionVector();
            SolutionVector sols = MGeneticAlgorithm.ToSolutions(theGA.Native.Finalize());
            WriteFinalData(theGA, sols);
            return sols;
        }

        private static void WriteFinalData(MGeneticAlgorithm theGA, SolutionVector sols)
        {
            ParameterStore p = theGA.Native.Parameters;
            if (!p.Flag("method.print_final_data", false)) return;
            string name = p.Text("method.sollenix.final_data_filename", "finaldata#.dat")
                           .Replace("#", theGA.Native.Generation.ToString());
            string dir = p.Text("method.sollenix.data_directory", string.Empty);
            string path = string.IsNullOrEmpty(dir) ? name : Path.Combine(dir, name);
            try
            {
                if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
                using (StreamWriter w = new StreamWriter(path, false))
                {
                    Module1.WriteSolutions(sols, w);
                }
            }
            catch (Exception e)
            {
                Logger.Error(theGA.GetName() + ": unable to write the final data file \"" + path + "\": " + e.Message);
            }
        }

        /// <summary>Restarts the engine's random sequence; 0 takes a seed from the clock.</summary>
        public static void ReSeed(uint seed) { GlobalRandom.ReSeed(seed); }

        /// <summary>The seed the engine's random sequence last started from.</summary>
        public static uint GetRandomSeed() { return GlobalRandom.Seed; }

        public static void ResetGlobalLoggingLevel(byte level) { Logger.GlobalLevel = level; }

        public static string GetGlobalLogFilename() { return Logger.GlobalLogFilename; }

        public static void FlushGlobalLogStreams() { Logger.Flush(); }

        /// <summary>The engine's type of design variable values.</summary>
        public static string GetXType() { return typeof(double).Name; }

        /// <summary>The engine's type of objective values.</summary>
        public static string GetFType() { return typeof(double).Name; }

        /// <summary>The engine's type of constraint values.</summary>
        public static string GetGType() { return typeof(double).Name; }

        /// <summary>Sets up the engine's global state once at start.</summary>
        internal static void InitializeEngine(string globalLogFilename, byte defaultLevel, uint rSeed,
                                              MAlgorithmConfig.FatalBehavior onFatal)
        {
            Logger.InitializeGlobal(globalLogFilename, defaultLevel);
            Logger.OnFatal = onFatal == MAlgorithmConfig.FatalBehavior.ABORT ? SOLLENIX.Engine.FatalBehavior.Abort : SOLLENIX.Engine.FatalBehavior.Throw;
            GlobalRandom.ReSeed(rSeed);
        }
    }
}
