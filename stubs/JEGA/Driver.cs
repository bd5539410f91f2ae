// Stand-in for the JEGA genetic-algorithm engine's managed front end (JEGA.FrontEnd.Managed), written for
// this project: the driver and a plain multi-objective genetic algorithm over integer variables.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace JEGA.FrontEnd.Managed
{
    public sealed class MDriver : IDisposable
    {
        private static bool _initialized;
        internal static Random Random = new Random();
        private readonly MProblemConfig _problem;

        public static bool IsJEGAInitialized() => _initialized;

        public static bool InitializeJEGA(string globalLogFilename, byte globalLogLevel, uint rSeed,
                                          MAlgorithmConfig.FatalBehavior onFatal)
        {
            _initialized = true;
            ReSeed(rSeed);
            return true;
        }

        /// <summary>A seed of 0 takes one from the clock.</summary>
        public static void ReSeed(uint rSeed) =>
            Random = rSeed == 0 ? new Random() : new Random(unchecked((int)rSeed));

        // The stand-in logs per algorithm (MAlgorithmConfig's file and level) and keeps no global stream.
        public static void ResetGlobalLoggingLevel(byte level) { }
        public static void FlushGlobalLogStreams() { }

        public MDriver(MProblemConfig problem) { _problem = problem; }

        /// <summary>Creates the algorithm and evaluates its initial population.</summary>
        public MGeneticAlgorithm InitializeAlgorithm(MAlgorithmConfig config) =>
            new MGeneticAlgorithm(_problem, config, new Random(Random.Next()));

        /// <summary>Runs one generation; False once converged or a limit is reached.</summary>
        public bool PerformNextIteration(MGeneticAlgorithm algorithm) => algorithm.NextGeneration();

        /// <summary>The non-dominated designs of the final population.</summary>
        public SolutionVector FinalizeAlgorithm(MGeneticAlgorithm algorithm)
        {
            var result = new SolutionVector();
            result.AddRange(Pareto.Front(algorithm.Population).Select(d => new MSolution(d)));
            return result;
        }

        public void Dispose() { }
    }

    public sealed class MGeneticAlgorithm : IDisposable
    {
        private readonly MProblemConfig _problem;
        private readonly MAlgorithmConfig _config;
        private readonly MParameterDatabase _db;
        private readonly Random _random;
        private readonly DateTime _start = DateTime.Now;
        // Every design evaluated so far, by its variable values: a child seen before is not evaluated again.
        private readonly Dictionary<string, MDesign> _evaluated = new Dictionary<string, MDesign>();
        // Fronts of the last num_generations generations, oldest first, for the metric tracker.
        private readonly Queue<List<MDesign>> _fronts = new Queue<List<MDesign>>();
        internal List<MDesign> Population;
        private ulong _generation, _evaluations;

        internal MGeneticAlgorithm(MProblemConfig problem, MAlgorithmConfig config, Random random)
        {
            _problem = problem;
            _config = config;
            _db = config.Parameters;
            _random = random;

            // Duplicate-free random population of the configured size (or every design, if fewer exist).
            var size = (double)_db.Get("method.population_size", 50UL);
            var possible = _problem.Variables.Aggregate(1.0, (p, v) => p * (v.Upper - v.Lower + 1));
            var designs = new Dictionary<string, MDesign>();
            while (designs.Count < Math.Min(size, possible))
            {
                var d = NewDesign(_problem.Variables.Select(v => (double)_random.Next(v.Lower, v.Upper + 1)).ToArray());
                if (!designs.ContainsKey(d.Key)) designs.Add(d.Key, d);
            }
            Population = Evaluate(designs.Values.ToList());
            Track();
        }

        public ulong GetGenerationNumber() => _generation;
        public ulong GetPopulationSize() => (ulong)Population.Count;

        private MDesign NewDesign(double[] variables) => new MDesign(variables, _problem.Objectives.Count);

        private List<MDesign> Evaluate(List<MDesign> designs)
        {
            var functor = _config.Evaluator.Functor;
            if (functor.IsBatchEvaluator())
            {
                var batch = new DesignVector();
                batch.AddRange(designs);
                if (!functor.Evaluate(batch, new List<MDesign>())) designs.ForEach(d => d.Illconditioned = true);
            }
            else
            {
                var concurrency = (int)Math.Max(1UL, _db.Get("method.jega.eval_concurrency", 1UL));
                Parallel.ForEach(designs, new ParallelOptions { MaxDegreeOfParallelism = concurrency },
                                 d => d.Illconditioned = !functor.Evaluate(d, new List<MDesign>()));
            }
            _evaluations += (ulong)designs.Count;
            designs.ForEach(d => _evaluated[d.Key] = d);
            return designs.Where(d => !d.Illconditioned).ToList();
        }

        internal bool NextGeneration()
        {
            _generation++;
            var known = new HashSet<string>(Population.Select(d => d.Key));
            var fresh = new List<MDesign>();
            var candidates = new List<MDesign>(Population);
            foreach (var child in Offspring())
            {
                if (!known.Add(child.Key)) continue;
                if (_evaluated.TryGetValue(child.Key, out var seen))
                {
                    if (!seen.Illconditioned) candidates.Add(seen);
                }
                else fresh.Add(child);
            }
            candidates.AddRange(Evaluate(fresh));
            Population = Select(candidates);

            var converged = Track();
            if (!string.IsNullOrEmpty(_config.LoggingFilename) && _config.LoggingLevel <= 2)
                File.AppendAllText(_config.LoggingFilename,
                    $"generation {_generation}: population {Population.Count}, evaluations {_evaluations}{Environment.NewLine}");

            return !converged
                && _generation < _db.Get("method.max_iterations", ulong.MaxValue)
                && _evaluations < _db.Get("method.max_function_evaluations", ulong.MaxValue)
                && (DateTime.Now - _start).TotalSeconds < _db.Get("method.max_time", double.MaxValue);
        }

        private IEnumerable<MDesign> Offspring()
        {
            var n = _problem.Variables.Count;
            var parents = Population;
            var children = new List<MDesign>();
            if (parents.Count >= 2 && n > 1 && _config.CrosserName != "null_crossover")
            {
                var pairs = (int)Math.Round(_db.Get("method.crossover_rate", 0.0) * parents.Count / 2);
                var points = (int)Math.Min((ulong)n - 1, Math.Max(1UL, _db.Get("method.jega.num_cross_points", 2UL)));
                for (var p = 0; p < pairs; p++)
                {
                    var a = parents[_random.Next(parents.Count)].Variables;
                    var b = parents[_random.Next(parents.Count)].Variables;
                    var c1 = new double[n];
                    var c2 = new double[n];
                    // Multi-point: swap sides at each cut point. Shuffle: every variable from a random parent.
                    var cuts = new HashSet<int>(Enumerable.Range(1, n - 1).OrderBy(i => _random.Next()).Take(points));
                    var fromA = true;
                    for (var i = 0; i < n; i++)
                    {
                        if (_config.CrosserName == "shuffle_random") fromA = _random.Next(2) == 0;
                        else if (cuts.Contains(i)) fromA = !fromA;
                        c1[i] = fromA ? a[i] : b[i];
                        c2[i] = fromA ? b[i] : a[i];
                    }
                    children.Add(NewDesign(c1));
                    children.Add(NewDesign(c2));
                }
            }
            // Mutation: each one copies a random design and gives one variable another value in its range.
            var mutations = (int)Math.Round(_db.Get("method.mutation_rate", 0.0) * parents.Count * n);
            for (var m = 0; m < mutations && parents.Count > 0; m++)
            {
                var vars = (double[])parents[_random.Next(parents.Count)].Variables.Clone();
                var i = _random.Next(n);
                var (_, lower, upper) = _problem.Variables[i];
                if (upper == lower) continue;
                var value = _random.Next(lower, upper);
                vars[i] = value >= vars[i] ? value + 1 : value;
                children.Add(NewDesign(vars));
            }
            return children;
        }

        /// <summary>
        /// Keeps every non-dominated design, then the best by fitness (domination count or layer rank)
        /// until the minimum selections and the shrinkage share of the population size are reached.
        /// </summary>
        private List<MDesign> Select(List<MDesign> candidates)
        {
            var fitness = _config.FitnessAssessorName == "layer_rank"
                ? Pareto.LayerRanks(candidates)
                : candidates.Select(d => candidates.Count(o => Pareto.Dominates(o, d))).ToArray();
            var target = Math.Max((double)_db.Get("method.jega.minimum_selections", 2UL),
                                  Math.Ceiling(_db.Get("method.jega.shrinkage_percentage", 0.9) *
                                               _db.Get("method.population_size", 50UL)));
            var ordered = Enumerable.Range(0, candidates.Count).OrderBy(i => fitness[i]).ToList();
            return ordered.Where((i, pos) => fitness[i] == 0 || pos < target).Select(i => candidates[i]).ToList();
        }

        /// <summary>
        /// The metric tracker: tells whether the front changed by less than method.jega.percent_change
        /// over the last method.jega.num_generations generations, and posts what it compares, as fractions
        /// (0 until that many generations have passed). Expanse and density: relative change of the area
        /// of the front's bounding box and of the front designs per unit of that area; depth: share of
        /// the older front dominated by the current one; percent_change and pareto_metric: the largest.
        /// </summary>
        private bool Track()
        {
            var front = Pareto.Front(Population).Where(d => d.Objectives.All(o => !double.IsInfinity(o) && !double.IsNaN(o))).ToList();
            var span = (int)Math.Max(1UL, _db.Get("method.jega.num_generations", 10UL));
            _fronts.Enqueue(front);
            var old = _fronts.Count > span ? _fronts.Dequeue() : null;

            double Expanse(List<MDesign> f) => f.Count == 0 ? 0 : Enumerable.Range(0, _problem.Objectives.Count)
                .Aggregate(1.0, (p, k) => p * (f.Max(d => d.Objectives[k]) - f.Min(d => d.Objectives[k])));
            double Density(List<MDesign> f) => Expanse(f) > 0 ? f.Count / Expanse(f) : f.Count;
            double Change(double now, double before) => before == 0 ? (now == 0 ? 0 : 1) : Math.Abs(now - before) / Math.Abs(before);

            var depth = old == null || old.Count == 0 ? 0 : (double)old.Count(o => front.Any(d => Pareto.Dominates(d, o))) / old.Count;
            var expanse = old == null ? 0 : Change(Expanse(front), Expanse(old));
            var density = old == null ? 0 : Change(Density(front), Density(old));
            var change = Math.Max(depth, Math.Max(expanse, density));
            MMessageBoard.Post("density", density);
            MMessageBoard.Post("depth", depth);
            MMessageBoard.Post("expanse", expanse);
            MMessageBoard.Post("percent_change", change);
            MMessageBoard.Post("pareto_metric", change);
            return (old == null ? 1 : change) < _db.Get("method.jega.percent_change", 0.1);
        }

        public void Dispose() { }
    }

    internal static class Pareto
    {
        internal static bool Dominates(MDesign a, MDesign b)
        {
            var better = false;
            for (var k = 0; k < a.Objectives.Length; k++)
            {
                if (a.Objectives[k] > b.Objectives[k]) return false;
                if (a.Objectives[k] < b.Objectives[k]) better = true;
            }
            return better;
        }

        internal static List<MDesign> Front(List<MDesign> designs) =>
            designs.Where(d => !designs.Any(o => Dominates(o, d))).ToList();

        /// <summary>Layer 0 is the front, layer 1 the front of the rest, and so on.</summary>
        internal static int[] LayerRanks(List<MDesign> designs)
        {
            var ranks = new int[designs.Count];
            var left = Enumerable.Range(0, designs.Count).ToList();
            for (var layer = 0; left.Count > 0; layer++)
            {
                var current = left.Where(i => !left.Any(j => Dominates(designs[j], designs[i]))).ToList();
                current.ForEach(i => ranks[i] = layer);
                left = left.Except(current).ToList();
            }
            return ranks;
        }
    }
}
