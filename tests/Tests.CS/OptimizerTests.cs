/*
 * Runs a multi-objective genetic algorithm on a two-variable problem and checks that the returned
 * solutions are feasible and do not dominate one another. ToyFunctor is the callback the evaluator
 * calls for each design. The algorithm config names its operators and reads its numeric settings
 * from the parameter database. MDriver steps the run one generation at a time and then finalizes
 * it into a solution set.
 */
using System.Collections.Generic;
using SOLLENIX.FrontEnd.Managed;
using Xunit;

namespace Tests.CS
{
    public class OptimizerTests
    {
        private class ToyFunctor : MEvaluationFunctor
        {
            public bool Evaluate(MDesign d, List<MDesign> inj)
            {
                // Index 0 is x and index 1 is y. For x = 1 and y = 1 the objectives are 2 and 3,
                // and the constraint value is 2, within the limit of 4.
                double x = d.GetVariable(0), y = d.GetVariable(1);
                d.SetObjective(0, x * x + y);
                d.SetObjective(1, (x - 2) * (x - 2) + 3 - y);
                d.SetConstraint(0, x + y);
                return true;
            }
            public bool Evaluate(DesignVector ds, List<MDesign> inj) { foreach (var d in ds) Evaluate(d, inj); return true; }
            public bool IsBatchEvaluator() => false;
            public bool MayInjectDesigns() => false;
        }

        [Fact]
        public void GeneticAlgorithmReturnsAFeasibleNonDominatedSet()
        {
            var alg = new MAlgorithmConfig(new MEvaluator(new ToyFunctor()));
            alg.SetAlgorithmType(MAlgorithmConfig.AlgType.MOGA);
            alg.SetConvergerName("max_generations");
            alg.SetCrosserName("multi_point_real");
            alg.SetMutatorName("offset_uniform");
            alg.SetNichePressureApplicatorName("distance");
            MParameterDatabase pdb = alg.GetParameterDB();
            pdb.AddSizeTypeParam("method.population_size", 40);
            pdb.AddSizeTypeParam("method.max_iterations", 30);
            pdb.AddDoubleParam("method.crossover_rate", 0.8);
            pdb.AddDoubleParam("method.mutation_rate", 0.2);
            pdb.AddSizeTypeParam("method.random_seed", 42);
            var prob = new MProblemConfig();
            prob.AddContinuumRealVariable("x", 0, 5, 3);
            prob.AddContinuumIntegerVariable("y", 0, 3);
            prob.AddNonlinearMinimizeObjective("f1");
            prob.AddNonlinearMinimizeObjective("f2");
            prob.AddNonlinearInequalityConstraint("x+y", 4.0);
            var driver = new MDriver(prob);
            MGeneticAlgorithm ga = driver.InitializeAlgorithm(alg);
            // Steps until the driver reports no further iteration, after which the generation
            // count equals method.max_iterations.
            while (driver.PerformNextIteration(ga)) { }
            Assert.Equal(30UL, ga.GetGenerationNumber());
            SolutionVector sols = driver.FinalizeAlgorithm(ga);
            Assert.NotEmpty(sols);
            foreach (MSolution a in sols)
            {
                Assert.True(a.IsFeasible() && a.GetVariable(0) + a.GetVariable(1) <= 4.0);
                // b dominates a when it is no worse in both objectives and strictly better in one.
                // Comparing a with itself never trips this, since neither is strictly better.
                foreach (MSolution b in sols)
                    Assert.False(b.GetObjective(0) <= a.GetObjective(0) && b.GetObjective(1) <= a.GetObjective(1)
                        && (b.GetObjective(0) < a.GetObjective(0) || b.GetObjective(1) < a.GetObjective(1)));
            }
        }
    }
}
