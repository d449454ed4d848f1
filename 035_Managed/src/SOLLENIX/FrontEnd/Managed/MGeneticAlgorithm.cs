using System.Collections.Generic;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// A genetic algorithm set up by <see cref="MDriver.InitializeAlgorithm"/>; the driver steps
    /// it and finalizes it. It reports its progress and its best designs so far.
    /// </summary>
    public class MGeneticAlgorithm
    {
        internal MGeneticAlgorithm(GeneticAlgorithm native, MAlgorithmConfig config)
        {
            Native = native;
            Config = config;
        }

        internal GeneticAlgorithm Native { get; }
        internal MAlgorithmConfig Config { get; }

        public string GetName() { return Native.Name; }

        /// <summary>The number of generations performed; 0 right after initialization.</summary>
        public ulong GetGenerationNumber() { return Native.Generation; }

        public ulong GetPopulationSize() { return (ulong)Native.Population.Count; }

        /// <summary>The best solutions so far: the non-dominated designs of a multi-objective
        /// algorithm, the best design of a single-objective one.</summary>
        public SolutionVector GetCurrentSolution()
        {
            return ToSolutions(Native.CurrentSolutions());
        }

        /// <summary>The single best design so far, or null if there is none.</summary>
        public MSolution GetBestDesign()
        {
            Design best = Native.BestDesign();
            return best == null ? null : new MSolution(best);
        }

        internal static SolutionVector ToSolutions(List<Design> designs)
        {
            SolutionVector sols = new SolutionVector(designs.Count);
            foreach (Design d in designs) sols.Add(new MSolution(d));
            return sols;
        }
    }
}
