// Stand-in for the native engine's genetic algorithms (a multi-objective GA and a
// single-objective GA). The parameter database names the operators and their settings: the
// initializer, crosser, mutator, fitness assessor, selector, niche pressure applicator,
// converger and main loop, the population size, the crossover and mutation rates, the limits
// and the random seed. Designs are evaluated through an IDesignEvaluator, which may also inject
// new designs. Constraints are handled by constrained domination (a feasible design beats an
// infeasible one; of two infeasible designs the one with less violation wins).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace SOLLENIX.Engine
{
    /// <summary>
    /// Runs a genetic algorithm over designs whose variables are handled as integer indices:
    /// Initialize builds generation 0 from flat-file or matrix rows, tops it up with distinct
    /// random designs to the population size, and evaluates them, and each NextGeneration call
    /// crosses and mutates members, drops offspring that repeat a member or an earlier offspring,
    /// and selects the next population from members plus valid children. The evaluator may inject
    /// designs, which EvaluateAll evaluates in further rounds until none are new. Rejected and
    /// ill-conditioned designs go to a bounded first-in-first-out discard cache, and an offspring
    /// matching a cached design takes its results without evaluation. After each generation the
    /// converger checks generation, evaluation, time or tracked-history limits, and
    /// CurrentSolutions, BestDesign and Finalize read the current population.
    /// </summary>
    public enum AlgorithmType { MOGA, SOGA }

    /// <summary>Evaluates designs for the engine: it sets each design's objectives and
    /// constraints (or marks it ill-conditioned) and may add new designs to the injections.</summary>
    public interface IDesignEvaluator
    {
        bool IsBatchEvaluator();
        bool MayInjectDesigns();
        /// <summary>Returns false if the design could not be evaluated.</summary>
        bool Evaluate(Design des, List<Design> injections);
        /// <summary>Returns false if any design could not be evaluated.</summary>
        bool Evaluate(IList<Design> designs, List<Design> injections);
    }

    /// <summary>The names under which the algorithm reads its settings.</summary>
    public static class ParameterKeys
    {
        public const string AlgorithmName = "method.sollenix.algorithm_name";
        public const string LogFile = "method.log_file";
        public const string LogLevel = "method.output";
        public const string Converger = "method.sollenix.convergence_type";
        public const string Crosser = "method.crossover_type";
        public const string Initializer = "method.initialization_type";
        public const string MainLoop = "method.sollenix.main_loop_type";
        public const string Mutator = "method.mutation_type";
        public const string FitnessAssessor = "method.fitness_type";
        public const string Selector = "method.replacement_type";
        public const string Nicher = "method.sollenix.niching_type";
        public const string PostProcessor = "method.sollenix.postprocessor_type";
        public const string RandomSeed = "method.random_seed";
        public const string PopulationSize = "method.population_size";
        public const string CrossoverRate = "method.crossover_rate";
        public const string NumCrossPoints = "method.sollenix.num_cross_points";
        public const string MutationRate = "method.mutation_rate";
        public const string MutationScale = "method.mutation_scale";
        public const string MaxGenerations = "method.max_iterations";
        public const string MaxEvaluations = "method.max_function_evaluations";
        public const string MaxTime = "method.max_time";
        public const string PercentChange = "method.sollenix.percent_change";
        public const string NumGenerations = "method.sollenix.num_generations";
        public const string EvalConcurrency = "method.sollenix.eval_concurrency";
        public const string FitnessLimit = "method.sollenix.fitness_limit";
        public const string ShrinkagePercentage = "method.sollenix.shrinkage_percentage";
        public const string MinimumSelections = "method.sollenix.minimum_selections";
        public const string NicheVector = "method.sollenix.niche_vector";
        public const string MaxDesigns = "method.sollenix.max_designs";
        public const string Weights = "responses.multi_objective_weights";
        public const string ConstraintPenalty = "method.constraint_penalty";
        public const string FlatFile = "method.flat_file";
        public const string FlatFiles = "method.flat_files";
        public const string InitializerDelimiter = "method.sollenix.initializer_delimiter";
        public const string DesignMatrix = "method.sollenix.design_matrix";
    }

    public sealed class GeneticAlgorithm
    {
        private static long _instances;

        private readonly ProblemDefinition _prob;
        private readonly IDesignEvaluator _eval;
        private readonly AlgorithmType _type;
        private readonly Random _rng;
        private readonly ParameterStore _p;

        private readonly string _name, _logFile, _initializer, _crosser, _mutator, _fitness, _selector, _nicher, _converger;
        private readonly byte _logLevel;
        private readonly int _popSize, _crossPoints, _concurrency, _minSelections, _trackedGens;
        private readonly double _crossRate, _mutRate, _mutScale, _fitnessLimit, _shrinkage, _penalty, _pctChange, _maxTime;
        private readonly ulong _maxGens, _maxEvals, _maxDesigns;
        private readonly double[] _nicheVector, _weights;

        private List<Design> _pop = new List<Design>();
        private readonly LinkedList<Design> _discards = new LinkedList<Design>();
        private readonly Dictionary<string, Design> _discardIndex = new Dictionary<string, Design>();
        private readonly List<double> _history = new List<double>();
        private List<Design> _lastFront = new List<Design>();
        private DateTime _start;
        private ulong _nextId = 1;

        public GeneticAlgorithm(ProblemDefinition problem, ParameterStore parameters, AlgorithmType type, IDesignEvaluator evaluator)
        {
            _prob = problem ?? throw new ArgumentNullException(nameof(problem));
            _p = parameters ?? throw new ArgumentNullException(nameof(parameters));
            _eval = evaluator ?? throw new ArgumentNullException(nameof(evaluator));
            _type = type;
            InstanceID = (ulong)System.Threading.Interlocked.Increment(ref _instances);

            _name = _p.Text(ParameterKeys.AlgorithmName, type.ToString());
            _logFile = _p.Text(ParameterKeys.LogFile, string.Empty);
            _logLevel = (byte)_p.Number(ParameterKeys.LogLevel, LogLevel.Default);

            bool moga = type == AlgorithmType.MOGA;
            _initializer = _p.Text(ParameterKeys.Initializer, "unique_random");
            _crosser = _p.Text(ParameterKeys.Crosser, "shuffle_random");
            _mutator = _p.Text(ParameterKeys.Mutator, "replace_uniform");
            _fitness = _p.Text(ParameterKeys.FitnessAssessor, moga ? "domination_count" : "weighted_sum_only");
            _selector = _p.Text(ParameterKeys.Selector, moga ? "below_limit" : "favor_feasible");
            _nicher = _p.Text(ParameterKeys.Nicher, "null_niching");
            _converger = _p.Text(ParameterKeys.Converger, "max_evals_or_gens");
            string mainLoop = _p.Text(ParameterKeys.MainLoop, "duplicate_free");
            string post = _p.Text(ParameterKeys.PostProcessor, "null_postprocessor");

            Require("initializer", _initializer, "unique_random", "flat_file", "double_matrix");
            Require("crosser", _crosser, "multi_point_real", "multi_point_binary", "multi_point_parameterized_binary", "shuffle_random");
            Require("mutator", _mutator, "replace_uniform", "bit_random", "local_uniform", "offset_uniform");
            Require("fitness assessor", _fitness, "domination_count", "weighted_sum_only");
            Require("selector", _selector, "below_limit", "favor_feasible");
            Require("niche pressure applicator", _nicher, "null_niching", "distance", "radial", "max_designs", "space_filling", "random");
            Require("converger", _converger, "max_evals_or_gens", "max_evaluations", "max_generations", "max_time",
                    "metric_tracker", "average_fitness_tracker", "best_fitness_tracker");
            Require("main loop", mainLoop, "duplicate_free");
            Require("post processor", post, "null_postprocessor");

            _popSize = (int)Math.Min(Math.Max(_p.Count(ParameterKeys.PopulationSize, 50), 1UL), int.MaxValue);
            _crossRate = Math.Max(0.0, _p.Number(ParameterKeys.CrossoverRate, 0.75));
            _crossPoints = (int)Math.Min(Math.Max(_p.Count(ParameterKeys.NumCrossPoints, 2), 1UL), int.MaxValue);
            _mutRate = Math.Max(0.0, _p.Number(ParameterKeys.MutationRate, 0.1));
            _mutScale = Math.Max(0.0, _p.Number(ParameterKeys.MutationScale, 0.15));
            _maxGens = _p.Count(ParameterKeys.MaxGenerations, 100);
            _maxEvals = _p.Count(ParameterKeys.MaxEvaluations, ulong.MaxValue);
            _maxTime = _p.Number(ParameterKeys.MaxTime, double.MaxValue);
            _pctChange = Math.Max(0.0, _p.Number(ParameterKeys.PercentChange, 0.1));
            _trackedGens = (int)Math.Min(Math.Max(_p.Count(ParameterKeys.NumGenerations, 10), 1UL), 100000UL);
            _concurrency = (int)Math.Min(Math.Max(_p.Count(ParameterKeys.EvalConcurrency, 1), 1UL), 1024UL);
            _fitnessLimit = _p.Number(ParameterKeys.FitnessLimit, 6.0);
            _shrinkage = Math.Max(0.0, _p.Number(ParameterKeys.ShrinkagePercentage, 0.9));
            _minSelections = (int)Math.Min(Math.Max(_p.Count(ParameterKeys.MinimumSelections, 2), 1UL), int.MaxValue);
            _maxDesigns = _p.Count(ParameterKeys.MaxDesigns, ulong.MaxValue);
            _nicheVector = PerObjective(_p.Has<double[]>(ParameterKeys.NicheVector) ? _p.Get<double[]>(ParameterKeys.NicheVector) : null, 0.01);
            _weights = PerObjective(_p.Has<double[]>(ParameterKeys.Weights) ? _p.Get<double[]>(ParameterKeys.Weights) : null, 1.0);
            _penalty = _p.Number(ParameterKeys.ConstraintPenalty, 1.0);

            ulong seed = _p.Count(ParameterKeys.RandomSeed, 0);
            _rng = new Random(seed != 0 ? unchecked((int)seed) : GlobalRandom.NextSeed());
        }

        public ulong InstanceID { get; }
        public string Name { get { return _name; } }
        public AlgorithmType Type { get { return _type; } }
        public ParameterStore Parameters { get { return _p; } }
        public ProblemDefinition Problem { get { return _prob; } }
        public ulong Generation { get; private set; }
        public ulong Evaluations { get; private set; }
        public bool Converged { get; private set; }
        public IReadOnlyList<Design> Population { get { return _pop; } }

        // ------------------------------------------------------------------ run control

        /// <summary>Creates and evaluates the initial population (generation 0).</summary>
        public void Initialize()
        {
            if (_prob.Variables.Count == 0) throw Logger.Fatal(_logFile, _name + ": the problem has no design variables.");
            if (_prob.Objectives.Count == 0) throw Logger.Fatal(_logFile, _name + ": the problem has no objectives.");
            _start = DateTime.Now;

            HashSet<string> known = new HashSet<string>();
            List<Design> initial = InitialDesigns(known);
            List<Design> done = EvaluateAll(initial, known);
            _pop = new List<Design>();
            foreach (Design d in done)
            {
                if (IsValid(d)) _pop.Add(d); else AddDiscard(d);
            }
            _lastFront = CurrentSolutions();
            Log(LogLevel.Normal, "initial population of " + _pop.Count + " designs (" + (done.Count - _pop.Count) + " ill-conditioned).");
        }

        /// <summary>Performs one generation; returns false once the converger says the run is over.</summary>
        public bool NextGeneration()
        {
            HashSet<string> known = new HashSet<string>(_pop.Select(d => d.Key()));
            List<Design> kids = _pop.Count == 0 ? RandomDesigns(_popSize, new HashSet<string>(known)) : Offspring();
            if ((ulong)kids.Count > _prob.MaxGuffSize) kids.RemoveRange((int)_prob.MaxGuffSize, kids.Count - (int)_prob.MaxGuffSize);

            // The duplicate-free main loop: offspring equal to a member or to an earlier offspring
            // are dropped, and one equal to a remembered discard takes its results unevaluated.
            List<Design> toEvaluate = new List<Design>();
            List<Design> children = new List<Design>();
            foreach (Design k in kids)
            {
                string key = k.Key();
                if (!known.Add(key)) continue;
                Design old;
                if (_discardIndex.TryGetValue(key, out old)) { k.TakeResultsOf(old); children.Add(k); }
                else toEvaluate.Add(k);
            }
            int newEvals = toEvaluate.Count;
            children.AddRange(EvaluateAll(toEvaluate, known));

            List<Design> pool = new List<Design>(_pop);
            foreach (Design c in children)
            {
                if (IsValid(c)) pool.Add(c); else AddDiscard(c);
            }

            List<Design> rejected;
            List<Design> next = _selector == "below_limit" ? SelectBelowLimit(pool, out rejected) : SelectFavorFeasible(pool, out rejected);
            foreach (Design d in rejected) AddDiscard(d);
            _pop = next;
            Generation++;

            Log(LogLevel.Normal, "generation " + Generation + ": population " + _pop.Count + ", " + newEvals
                + " new designs evaluated, " + Evaluations + " evaluations in all.");
            Converged = CheckConvergence();
            if (Converged) Log(LogLevel.Normal, "converged by " + _converger + " at generation " + Generation + ".");
            return !Converged;
        }

        /// <summary>The best designs found so far: the non-dominated population members for a
        /// multi-objective run, the best member (and any exact ties) for a single-objective one.</summary>
        public List<Design> CurrentSolutions()
        {
            if (_pop.Count == 0) return new List<Design>();
            if (_type == AlgorithmType.MOGA)
            {
                double[] counts = DominationCounts(_pop);
                return _pop.Where((d, i) => counts[i] == 0).ToList();
            }
            List<Design> order = FavorFeasibleOrder(_pop, WeightedSums(_pop));
            Design best = order[0];
            double bestFit = WeightedSum(best);
            double bestViol = _prob.Violation(best);
            return order.Where(d => WeightedSum(d) == bestFit && _prob.Violation(d) == bestViol).ToList();
        }

        /// <summary>The single best design, or null if there is none.</summary>
        public Design BestDesign()
        {
            if (_pop.Count == 0) return null;
            if (_type == AlgorithmType.MOGA)
            {
                double[] counts = DominationCounts(_pop);
                return Enumerable.Range(0, _pop.Count)
                                 .OrderBy(i => counts[i]).ThenBy(i => _prob.Violation(_pop[i])).ThenBy(i => _pop[i].ID)
                                 .Select(i => _pop[i]).First();
            }
            return FavorFeasibleOrder(_pop, WeightedSums(_pop))[0];
        }

        /// <summary>Ends the run and returns its final solutions.</summary>
        public List<Design> Finalize()
        {
            List<Design> sols = CurrentSolutions();
            Log(LogLevel.Normal, "finished after " + Generation + " generations and " + Evaluations
                + " evaluations with " + sols.Count + " final solutions.");
            Logger.Flush();
            return sols;
        }

        // ------------------------------------------------------------------ initialization

        private List<Design> InitialDesigns(HashSet<string> known)
        {
            List<Design> list = new List<Design>();
            if (_initializer == "flat_file")
            {
                List<string> files = new List<string>();
                string one = _p.Text(ParameterKeys.FlatFile, string.Empty);
                if (one.Length > 0) files.Add(one);
                if (_p.Has<string[]>(ParameterKeys.FlatFiles)) files.AddRange(_p.Get<string[]>(ParameterKeys.FlatFiles).Where(f => !string.IsNullOrEmpty(f)));
                string delim = _p.Text(ParameterKeys.InitializerDelimiter, string.Empty);
                foreach (string f in files) ReadFlatFile(f, delim, list, known);
            }
            else if (_initializer == "double_matrix" && _p.Has<double[][]>(ParameterKeys.DesignMatrix))
            {
                foreach (double[] row in _p.Get<double[][]>(ParameterKeys.DesignMatrix)) AddValues(row, list, known);
            }
            list.AddRange(RandomDesigns(_popSize - list.Count, known));
            return list;
        }

        /// <summary>Reads one design a line: the first values are the variable values; any
        /// further columns (objectives, constraints) are ignored.</summary>
        private void ReadFlatFile(string file, string delim, List<Design> into, HashSet<string> known)
        {
            string[] lines;
            try
            {
                lines = File.ReadAllLines(file);
            }
            catch (Exception e)
            {
                throw Logger.Fatal(_logFile, _name + ": unable to read the initialization file \"" + file + "\": " + e.Message);
            }
            int n = _prob.Variables.Count;
            foreach (string line in lines)
            {
                string[] parts = delim.Length > 0
                    ? line.Split(new[] { delim }, StringSplitOptions.RemoveEmptyEntries)
                    : line.Split(new[] { ' ', '\t', ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length < n) continue;
                double[] values = new double[n];
                bool ok = true;
                for (int i = 0; i < n && ok; i++)
                {
                    ok = double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out values[i])
                         || double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out values[i]);
                }
                if (ok) AddValues(values, into, known);
                else Log(LogLevel.Verbose, "skipped unreadable line \"" + line + "\" of " + file + ".");
            }
        }

        private void AddValues(IList<double> values, List<Design> into, HashSet<string> known)
        {
            if (values == null || values.Count < _prob.Variables.Count) return;
            Design d = new Design(_prob);
            for (int i = 0; i < d.Variables.Length; i++) d.Variables[i] = _prob.Variables[i].RepOfValue(values[i]);
            if (known.Add(d.Key())) { d.ID = _nextId++; into.Add(d); }
        }

        /// <summary>Up to count new random designs, distinct from the known ones.</summary>
        private List<Design> RandomDesigns(int count, HashSet<string> known)
        {
            List<Design> list = new List<Design>();
            for (int tries = 0; list.Count < count && tries < 20 * Math.Max(count, 1); tries++)
            {
                long[] idx = new long[_prob.Variables.Count];
                for (int i = 0; i < idx.Length; i++) idx[i] = RandomIndex(_prob.Variables[i].Count);
                Design d = FromIndices(idx);
                if (known.Add(d.Key())) list.Add(d);
            }
            return list;
        }

        // ------------------------------------------------------------------ variation

        private List<Design> Offspring()
        {
            List<Design> kids = new List<Design>();
            int pairs = (int)Math.Round(_crossRate * _popSize / 2.0);
            for (int c = 0; c < pairs; c++)
            {
                Design a = _pop[_rng.Next(_pop.Count)];
                Design b = _pop[_rng.Next(_pop.Count)];
                long[] x = Indices(a), y = Indices(b);
                Cross(x, y);
                kids.Add(FromIndices(x));
                kids.Add(FromIndices(y));
            }
            int mutants = (int)Math.Round(_mutRate * _popSize);
            for (int m = 0; m < mutants; m++)
            {
                long[] x = Indices(_pop[_rng.Next(_pop.Count)]);
                Mutate(x);
                kids.Add(FromIndices(x));
            }
            return kids;
        }

        private void Cross(long[] x, long[] y)
        {
            int n = x.Length;
            switch (_crosser)
            {
                case "shuffle_random":
                    for (int i = 0; i < n; i++) if (_rng.Next(2) == 1) Swap(x, y, i);
                    break;
                case "multi_point_real":
                    bool[] mask = CutMask(n, _crossPoints);
                    for (int i = 0; i < n; i++) if (mask[i]) Swap(x, y, i);
                    break;
                case "multi_point_binary":
                    bool[] bx = ToBits(x), by = ToBits(y);
                    bool[] bm = CutMask(bx.Length, _crossPoints);
                    for (int i = 0; i < bx.Length; i++) if (bm[i]) { bool t = bx[i]; bx[i] = by[i]; by[i] = t; }
                    FromBits(bx, x);
                    FromBits(by, y);
                    break;
                default: // multi_point_parameterized_binary: the cuts fall within each variable
                    for (int i = 0; i < n; i++)
                    {
                        VariableInfo v = _prob.Variables[i];
                        int bits = v.Bits;
                        if (bits == 0) continue;
                        bool[] vm = CutMask(bits, Math.Min(_crossPoints, Math.Max(bits - 1, 1)));
                        long a = x[i], b = y[i], na = 0, nb = 0;
                        for (int j = 0; j < bits; j++)
                        {
                            long bit = 1L << (bits - 1 - j);
                            long ba = a & bit, bb = b & bit;
                            na |= vm[j] ? bb : ba;
                            nb |= vm[j] ? ba : bb;
                        }
                        x[i] = na % v.Count;
                        y[i] = nb % v.Count;
                    }
                    break;
            }
        }

        private void Mutate(long[] x)
        {
            int i = _rng.Next(x.Length);
            VariableInfo v = _prob.Variables[i];
            switch (_mutator)
            {
                case "replace_uniform":
                    x[i] = RandomIndex(v.Count);
                    break;
                case "bit_random":
                    bool[] bits = ToBits(x);
                    if (bits.Length == 0) return;
                    int b = _rng.Next(bits.Length);
                    bits[b] = !bits[b];
                    FromBits(bits, x);
                    break;
                case "local_uniform":
                    // Moves to a nearby representation: at most 5% of the range (at least one step) away.
                    long w = Math.Max(1L, (v.Count - 1) / 20);
                    long step = 1L + RandomIndex(w);
                    x[i] = Clamp(x[i] + (_rng.Next(2) == 0 ? -step : step), v.Count);
                    break;
                default: // offset_uniform: a uniform offset of up to the mutation scale times the range
                    double off = (2.0 * _rng.NextDouble() - 1.0) * _mutScale * (v.Count - 1);
                    x[i] = Clamp(x[i] + (long)Math.Round(off), v.Count);
                    break;
            }
        }

        /// <summary>A mask over length positions that switches at points random cuts.</summary>
        private bool[] CutMask(int length, int points)
        {
            bool[] mask = new bool[length];
            if (length < 2) return mask;
            SortedSet<int> cuts = new SortedSet<int>();
            int want = Math.Min(points, length - 1);
            while (cuts.Count < want) cuts.Add(1 + _rng.Next(length - 1));
            bool on = false;
            for (int i = 0; i < length; i++)
            {
                if (cuts.Contains(i)) on = !on;
                mask[i] = on;
            }
            return mask;
        }

        private bool[] ToBits(long[] x)
        {
            List<bool> bits = new List<bool>();
            for (int i = 0; i < x.Length; i++)
            {
                int n = _prob.Variables[i].Bits;
                for (int j = n - 1; j >= 0; j--) bits.Add(((x[i] >> j) & 1L) == 1L);
            }
            return bits.ToArray();
        }

        private void FromBits(bool[] bits, long[] x)
        {
            int pos = 0;
            for (int i = 0; i < x.Length; i++)
            {
                VariableInfo v = _prob.Variables[i];
                long val = 0;
                for (int j = 0; j < v.Bits; j++) val = (val << 1) | (bits[pos++] ? 1L : 0L);
                x[i] = val % v.Count;
            }
        }

        private static void Swap(long[] x, long[] y, int i)
        {
            long t = x[i]; x[i] = y[i]; y[i] = t;
        }

        private static long Clamp(long i, long count)
        {
            return Math.Max(0L, Math.Min(i, count - 1));
        }

        private long RandomIndex(long count)
        {
            if (count <= 1) return 0L;
            return Math.Min(count - 1, (long)(_rng.NextDouble() * count));
        }

        private long[] Indices(Design d)
        {
            long[] idx = new long[d.Variables.Length];
            for (int i = 0; i < idx.Length; i++) idx[i] = _prob.Variables[i].IndexOfRep(d.Variables[i]);
            return idx;
        }

        private Design FromIndices(long[] idx)
        {
            Design d = new Design(_prob);
            for (int i = 0; i < idx.Length; i++) d.Variables[i] = _prob.Variables[i].RepOfIndex(idx[i]);
            d.ID = _nextId++;
            return d;
        }

        // ------------------------------------------------------------------ evaluation

        /// <summary>Evaluates the designs and then, round after round, any new designs injected
        /// by the evaluator; returns all of them, evaluated or marked ill-conditioned.</summary>
        private List<Design> EvaluateAll(List<Design> designs, HashSet<string> known)
        {
            List<Design> done = new List<Design>();
            List<Design> pending = designs;
            while (pending.Count > 0)
            {
                List<Design> injected = new List<Design>();
                if (_eval.IsBatchEvaluator())
                {
                    try
                    {
                        _eval.Evaluate(pending, injected);
                    }
                    catch (Exception e)
                    {
                        Log(LogLevel.Quiet, "the batch evaluation of " + pending.Count + " designs failed: " + e.Message);
                        foreach (Design d in pending) d.Illconditioned = true;
                    }
                }
                else if (_concurrency <= 1 || pending.Count == 1)
                {
                    foreach (Design d in pending) EvaluateOne(d, injected);
                }
                else
                {
                    object gate = new object();
                    Parallel.ForEach(pending, new ParallelOptions { MaxDegreeOfParallelism = _concurrency }, d =>
                    {
                        List<Design> mine = new List<Design>();
                        EvaluateOne(d, mine);
                        lock (gate) injected.AddRange(mine);
                    });
                }
                Evaluations += (ulong)pending.Count;
                foreach (Design d in pending)
                {
                    if (d.Objectives.Any(double.IsNaN) || d.Constraints.Any(double.IsNaN)) d.Illconditioned = true;
                    d.Evaluated = true;
                }
                done.AddRange(pending);

                pending = new List<Design>();
                if (!_eval.MayInjectDesigns()) continue;
                foreach (Design d in injected)
                {
                    if (d == null || d.Problem != _prob || !known.Add(d.Key())) continue;
                    d.ID = _nextId++;
                    d.Evaluated = false;
                    pending.Add(d);
                }
            }
            return done;
        }

        private void EvaluateOne(Design d, List<Design> injections)
        {
            bool ok;
            try
            {
                ok = _eval.Evaluate(d, injections);
            }
            catch (Exception e)
            {
                Log(LogLevel.Quiet, "the evaluation of design " + d.ID + " failed: " + e.Message);
                ok = false;
            }
            if (!ok) d.Illconditioned = true;
        }

        private static bool IsValid(Design d)
        {
            return d.Evaluated && !d.Illconditioned;
        }

        private void AddDiscard(Design d)
        {
            if (!_prob.DiscardTracking || _prob.MaxDiscardCacheSize == 0) return;
            string key = d.Key();
            if (_discardIndex.ContainsKey(key)) return;
            _discardIndex[key] = d;
            _discards.AddLast(d);
            while ((ulong)_discards.Count > _prob.MaxDiscardCacheSize)
            {
                _discardIndex.Remove(_discards.First.Value.Key());
                _discards.RemoveFirst();
            }
        }

        // ------------------------------------------------------------------ fitness and selection

        /// <summary>True if a beats b: feasibility first, then less violation, then Pareto dominance
        /// of the objectives in the minimization sense.</summary>
        private bool Dominates(Design a, Design b)
        {
            double va = _prob.Violation(a), vb = _prob.Violation(b);
            if (va > 0.0 || vb > 0.0) return va < vb;
            bool better = false;
            for (int i = 0; i < a.Objectives.Length; i++)
            {
                double fa = _prob.Objectives[i].Minimized(a.Objectives[i]);
                double fb = _prob.Objectives[i].Minimized(b.Objectives[i]);
                if (fa > fb) return false;
                if (fa < fb) better = true;
            }
            return better;
        }

        private double[] DominationCounts(List<Design> designs)
        {
            double[] counts = new double[designs.Count];
            for (int i = 0; i < designs.Count; i++)
                for (int j = 0; j < designs.Count; j++)
                    if (i != j && Dominates(designs[j], designs[i])) counts[i]++;
            return counts;
        }

        private double WeightedSum(Design d)
        {
            double s = 0.0;
            for (int i = 0; i < d.Objectives.Length; i++) s += _weights[i] * _prob.Objectives[i].Minimized(d.Objectives[i]);
            return s + _penalty * _prob.Violation(d);
        }

        private double[] WeightedSums(List<Design> designs)
        {
            return designs.Select(WeightedSum).ToArray();
        }

        private double[] Fitness(List<Design> designs)
        {
            return _fitness == "domination_count" ? DominationCounts(designs) : WeightedSums(designs);
        }

        /// <summary>Feasible designs first by fitness, then infeasible ones by violation and fitness.</summary>
        private List<Design> FavorFeasibleOrder(List<Design> designs, double[] fit)
        {
            return Enumerable.Range(0, designs.Count)
                             .OrderBy(i => _prob.Violation(designs[i]) > 0.0 ? 1 : 0)
                             .ThenBy(i => _prob.Violation(designs[i]))
                             .ThenBy(i => fit[i])
                             .ThenBy(i => designs[i].ID)
                             .Select(i => designs[i]).ToList();
        }

        private List<Design> SelectFavorFeasible(List<Design> pool, out List<Design> rejected)
        {
            List<Design> order = FavorFeasibleOrder(pool, Fitness(pool));
            rejected = order.Skip(_popSize).ToList();
            return order.Take(_popSize).ToList();
        }

        /// <summary>Keeps the designs whose fitness is at most the fitness limit, but at least the
        /// shrinkage percentage of the previous population (and the minimum selections); the best
        /// ones (lowest fitness) are always kept, and the population is trimmed to the population
        /// size except for them. The niche pressure applicator then thins the best ones.</summary>
        private List<Design> SelectBelowLimit(List<Design> pool, out List<Design> rejected)
        {
            double[] fit = Fitness(pool);
            List<int> order = Enumerable.Range(0, pool.Count)
                                        .OrderBy(i => fit[i]).ThenBy(i => _prob.Violation(pool[i])).ThenBy(i => pool[i].ID).ToList();
            double bestFit = order.Count > 0 ? fit[order[0]] : 0.0;
            int target = Math.Min(pool.Count, Math.Max(_minSelections, (int)Math.Ceiling(_shrinkage * _pop.Count)));
            int cap = Math.Max(target, _popSize);
            List<int> keep = new List<int>();
            foreach (int i in order)
            {
                bool best = fit[i] == bestFit;
                if (best || keep.Count < target || (fit[i] <= _fitnessLimit && keep.Count < cap)) keep.Add(i);
            }
            HashSet<int> kept = new HashSet<int>(keep);
            rejected = order.Where(i => !kept.Contains(i)).Select(i => pool[i]).ToList();

            List<Design> bests = keep.Where(i => fit[i] == bestFit).Select(i => pool[i]).ToList();
            List<Design> niched = Niche(bests);
            HashSet<Design> gone = new HashSet<Design>(niched);
            rejected.AddRange(niched);
            return keep.Select(i => pool[i]).Where(d => !gone.Contains(d)).ToList();
        }

        /// <summary>Thins the best designs so that they spread over the objective space; returns
        /// the designs it removes.</summary>
        private List<Design> Niche(List<Design> bests)
        {
            List<Design> removed = new List<Design>();
            if (_nicher == "null_niching" || bests.Count < 2) return removed;

            int m = _prob.Objectives.Count;
            double[] lo = new double[m], range = new double[m];
            for (int k = 0; k < m; k++)
            {
                double min = double.MaxValue, max = double.MinValue;
                foreach (Design d in bests)
                {
                    double f = _prob.Objectives[k].Minimized(d.Objectives[k]);
                    min = Math.Min(min, f); max = Math.Max(max, f);
                }
                lo[k] = min; range[k] = max - min;
            }
            Func<Design, int, double> norm = (d, k) => range[k] > 0.0 ? (_prob.Objectives[k].Minimized(d.Objectives[k]) - lo[k]) / range[k] : 0.0;

            List<Design> kept = new List<Design>();
            if (_nicher == "random")
            {
                kept.AddRange(bests);
                while ((ulong)kept.Count > _maxDesigns && kept.Count > 1)
                {
                    int r = _rng.Next(kept.Count);
                    removed.Add(kept[r]);
                    kept.RemoveAt(r);
                }
                return removed;
            }

            foreach (Design d in bests)
            {
                bool crowded = kept.Any(k =>
                {
                    if (_nicher == "radial" || _nicher == "space_filling")
                    {
                        double s = 0.0;
                        for (int j = 0; j < m; j++) { double t = norm(d, j) - norm(k, j); s += t * t; }
                        return Math.Sqrt(s) < _nicheVector[0];
                    }
                    for (int j = 0; j < m; j++)
                        if (Math.Abs(norm(d, j) - norm(k, j)) > _nicheVector[j]) return false;
                    return true;
                });
                if (crowded) removed.Add(d); else kept.Add(d);
            }

            if (_nicher == "max_designs")
            {
                while ((ulong)kept.Count > _maxDesigns && kept.Count > 1)
                {
                    // Drops the design nearest to another, so the rest stay spread out.
                    int worst = 0;
                    double worstDist = double.MaxValue;
                    for (int a = 0; a < kept.Count; a++)
                    {
                        double nearest = double.MaxValue;
                        for (int b = 0; b < kept.Count; b++)
                        {
                            if (a == b) continue;
                            double s = 0.0;
                            for (int j = 0; j < m; j++) { double t = norm(kept[a], j) - norm(kept[b], j); s += t * t; }
                            nearest = Math.Min(nearest, s);
                        }
                        if (nearest < worstDist) { worstDist = nearest; worst = a; }
                    }
                    removed.Add(kept[worst]);
                    kept.RemoveAt(worst);
                }
            }
            return removed;
        }

        // ------------------------------------------------------------------ convergence

        private bool CheckConvergence()
        {
            bool gens = Generation >= _maxGens;
            bool evals = Evaluations >= _maxEvals;
            switch (_converger)
            {
                case "max_generations": return gens;
                case "max_evaluations": return evals;
                case "max_evals_or_gens": return gens || evals;
                case "max_time": return gens || evals || (DateTime.Now - _start).TotalSeconds >= _maxTime;
                case "metric_tracker": return TrackMetric() || gens || evals;
                default: return TrackFitness() || gens || evals;
            }
        }

        /// <summary>Measures how much the Pareto front moved this generation (the change of its
        /// expanse and density and the share of the new front that dominates the old one), posts
        /// the figures on the message board, and reports convergence once the largest movement
        /// over the tracked generations is at most the percent change.</summary>
        private bool TrackMetric()
        {
            List<Design> front = CurrentSolutions();
            double expanse, density, oldExpanse, oldDensity;
            FrontFigures(front, out expanse, out density);
            FrontFigures(_lastFront, out oldExpanse, out oldDensity);
            double depth = front.Count == 0 ? 0.0
                : (double)front.Count(d => !_lastFront.Contains(d) && _lastFront.Any(o => Dominates(d, o))) / front.Count;
            double metric = Math.Max(depth, Math.Max(RelativeChange(oldExpanse, expanse), RelativeChange(oldDensity, density)));
            _lastFront = front;

            _history.Add(metric);
            if (_history.Count > _trackedGens) _history.RemoveAt(0);
            double pct = _history.Max();

            Post("metric_tracker", "expanse", expanse);
            Post("metric_tracker", "density", density);
            Post("metric_tracker", "depth", depth * 100.0);
            Post("metric_track_converger", "metric", metric);
            Post("metric_track_converger", "curr_pct_chng", pct);
            return _history.Count >= _trackedGens && pct <= _pctChange;
        }

        private void FrontFigures(List<Design> front, out double expanse, out double density)
        {
            double s = 0.0;
            for (int k = 0; k < _prob.Objectives.Count; k++)
            {
                if (front.Count == 0) break;
                double min = front.Min(d => d.Objectives[k]), max = front.Max(d => d.Objectives[k]);
                s += (max - min) * (max - min);
            }
            expanse = Math.Sqrt(s);
            density = expanse > 0.0 ? front.Count / expanse : front.Count;
        }

        /// <summary>For average_fitness_tracker and best_fitness_tracker: convergence once the
        /// average (or best) fitness changed by at most the percent change over the tracked generations.</summary>
        private bool TrackFitness()
        {
            if (_pop.Count == 0) return false;
            double[] fit = WeightedSums(_pop);
            _history.Add(_converger == "best_fitness_tracker" ? fit.Min() : fit.Average());
            if (_history.Count > _trackedGens + 1) _history.RemoveAt(0);
            if (_history.Count <= _trackedGens) return false;
            return RelativeChange(_history[0], _history[_history.Count - 1]) <= _pctChange;
        }

        private static double RelativeChange(double from, double to)
        {
            if (from == to) return 0.0;
            if (from == 0.0) return 1.0;
            return Math.Abs(to - from) / Math.Abs(from);
        }

        // ------------------------------------------------------------------ helpers

        private void Post(string senderType, string tag, double value)
        {
            SOLLENIX.Utilities.MessageBoard.Post(senderType, InstanceID, tag, value.ToString("R", CultureInfo.CurrentCulture));
        }

        private void Log(byte level, string text)
        {
            Logger.Write(_logFile, _logLevel, level, _name + ": " + text);
        }

        private double[] PerObjective(double[] given, double def)
        {
            double[] v = new double[Math.Max(_prob.Objectives.Count, 1)];
            for (int i = 0; i < v.Length; i++)
                v[i] = given == null || given.Length == 0 ? def : given[Math.Min(i, given.Length - 1)];
            return v;
        }

        private void Require(string what, string name, params string[] known)
        {
            if (Array.IndexOf(known, name) < 0)
                throw Logger.Fatal(_logFile, _name + ": unknown " + what + " \"" + name + "\"; known ones are " + string.Join(", ", known) + ".");
        }
    }
}
