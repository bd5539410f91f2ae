// Stand-in for the JEGA genetic-algorithm engine's managed front end (JEGA.FrontEnd.Managed), written for
// this project: the problem/algorithm configuration, parameter database, design and evaluation-callback
// types that Dravotix.ReNCAT.JEGA uses.
using System;
using System.Collections.Generic;

namespace JEGA.FrontEnd.Managed
{
    public class DoubleVector : List<double> { }

    public class DesignVector : List<MDesign> { }

    public class SolutionVector : List<MSolution> { }

    /// <summary>The project's evaluation callback: sets the objectives of each design it is given.</summary>
    public interface MEvaluationFunctor
    {
        bool Evaluate(MDesign design, List<MDesign> injections);
        bool Evaluate(DesignVector designs, List<MDesign> injections);
        bool IsBatchEvaluator();
    }

    public sealed class MEvaluator : IDisposable
    {
        internal readonly MEvaluationFunctor Functor;
        public MEvaluator(MEvaluationFunctor functor) { Functor = functor; }
        public void Dispose() { }
    }

    /// <summary>Objectives (all minimized) and integer variables of a problem.</summary>
    public sealed class MProblemConfig
    {
        internal readonly List<string> Objectives = new List<string>();
        internal readonly List<(string Name, int Lower, int Upper)> Variables = new List<(string, int, int)>();

        public bool AddNonlinearMinimizeObjective(string name) { Objectives.Add(name); return true; }

        public bool AddContinuumIntegerVariable(string name, int lowerBound, int upperBound)
        {
            Variables.Add((name, lowerBound, upperBound));
            return true;
        }
    }

    /// <summary>Named parameters of an algorithm (keys as in "method.population_size").</summary>
    public sealed class MParameterDatabase
    {
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>();

        public bool AddSizeTypeParam(string name, ulong value) { _values[name] = value; return true; }
        public bool AddDoubleParam(string name, double value) { _values[name] = value; return true; }
        public bool AddBooleanParam(string name, bool value) { _values[name] = value; return true; }
        public bool AddStringParam(string name, string value) { _values[name] = value; return true; }
        public bool AddDoubleVectorParam(string name, DoubleVector value) { _values[name] = value; return true; }

        internal T Get<T>(string name, T fallback) => _values.TryGetValue(name, out var v) ? (T)v : fallback;
    }

    /// <summary>Operator names and settings of one genetic algorithm.</summary>
    public sealed class MAlgorithmConfig : IDisposable
    {
        public enum FatalBehavior { ABORT, THROW }
        public enum AlgType { MOGA, SOGA }

        internal readonly MEvaluator Evaluator;
        internal readonly MParameterDatabase Parameters = new MParameterDatabase();
        internal string CrosserName = "null_crossover", FitnessAssessorName = "domination_count", LoggingFilename = "";
        internal byte LoggingLevel = 2;

        public MAlgorithmConfig(MEvaluator evaluator) { Evaluator = evaluator; }

        public MParameterDatabase GetParameterDB() => Parameters;

        public bool SetAlgorithmType(AlgType type)
        {
            if (type != AlgType.MOGA) throw new NotSupportedException("This JEGA stand-in runs MOGA only.");
            return true;
        }

        public bool SetFitnessAssessorName(string name) { FitnessAssessorName = name; return true; }
        public bool SetCrosserName(string name) { CrosserName = name; return true; }
        public bool SetLoggingFilename(string name) { LoggingFilename = name ?? ""; return true; }
        public bool SetDefaultLoggingLevel(byte level) { LoggingLevel = level; return true; }

        // Names this stand-in does not tell apart: one plain operator each serves them all
        // (duplicate-free main loop, unique random initializer, bit mutation, keep-non-dominated
        // selector, metric-tracker converger, no niching, no post-processing).
        public bool SetAlgorithmName(string name) => true;
        public bool SetMainLoopName(string name) => true;
        public bool SetInitializerName(string name) => true;
        public bool SetSelectorName(string name) => true;
        public bool SetMutatorName(string name) => true;
        public bool SetConvergerName(string name) => true;
        public bool SetNichePressureApplicatorName(string name) => true;
        public bool SetPostProcessorName(string name) => true;

        public void Dispose() { }
    }

    /// <summary>A design under evaluation: variable values in, objective values out.</summary>
    public sealed class MDesign
    {
        internal readonly double[] Variables;
        internal readonly double[] Objectives;
        internal bool Illconditioned;

        internal MDesign(double[] variables, int objectiveCount)
        {
            Variables = variables;
            Objectives = new double[objectiveCount];
        }

        internal string Key => string.Join(",", Variables);

        public double GetVariable(ulong index) => Variables[index];
        public void SetObjective(ulong index, double value) => Objectives[index] = value;
    }

    /// <summary>A design of the final set.</summary>
    public sealed class MSolution
    {
        private readonly MDesign _design;
        internal MSolution(MDesign design) { _design = design; }
        public double GetVariable(ulong index) => _design.Variables[index];
    }

    public delegate void MMessageHandler(string message, double value);

    /// <summary>
    /// Where the converger posts its metrics after each generation ("density", "depth", "expanse",
    /// "percent_change", "pareto_metric").
    /// </summary>
    public static class MMessageBoard
    {
        public static event MMessageHandler MessagePosted;
        internal static void Post(string message, double value) => MessagePosted?.Invoke(message, value);
    }
}
