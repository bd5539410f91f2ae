using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Dravotix.ANOMLE;
using Dravotix.ANOMLE.SolverInterface;
using Xunit;

public class HighsSolverTests
{
    // Builds the model, sends it through SolverPopulator (every start is the "no value"
    // Double.MaxValue), solves it with HiGHS and reads the values back.
    static SolverResult Solve(Model model, out Dictionary<DecisionVariable, double> values, double targetGap = 0.0, int timeLimit = 60)
    {
        using (var solver = new Dravotix.ANOMLE.HighsSolver.HighsSolver())
        {
            Assert.True(solver.InitializeOptimizationSeries(TextWriter.Null));
            var map = SolverPopulator.PopulateSolver(model, solver);
            solver.InitializeRun(new PhaseControlParameters { TargetGap = targetGap, TimeLimitSeconds = timeLimit, NumOfCores = 1 });
            var result = solver.Solve();
            values = new Dictionary<DecisionVariable, double>();
            ResultsExtractor.SaveResultsToMap(solver, (Dictionary<DecisionVariable, int>)map, values);
            return result;
        }
    }

    // min 3a + 2b  s.t.  a + b >= 3.5,  a integer in [0, 10],  b in [0, 1] (+ a <= maxA): the CBC
    // test's model. The LP relaxation gives 9.5; the integer optimum is a = 3, b = 0.5 (10).
    static SolverResult SolveMip(double maxA, out Dictionary<DecisionVariable, double> values, out DecisionVariable a, out DecisionVariable b)
    {
        var model = new Model();
        a = model.AddVar("a", DecisionDomain.Integer, 0, 10);
        b = model.AddVar("b", DecisionDomain.Continuous, 0, 1);
        model.AddConstraint(a + b >= 3.5);
        model.AddConstraint(a <= maxA);
        model.SetObjective(OptimizationSense.Minimize, 3 * a + 2 * b);
        return Solve(model, out values);
    }

    [Fact]
    public void SolvesMixedIntegerModelToTheSameOptimumAsCbc()
    {
        var result = SolveMip(10, out var values, out var a, out var b);

        Assert.True(result.HasResults);
        Assert.Equal(RunTerminationStatus.Optimal, result.TerminationStatus);
        Assert.Equal(10.0, result.FinalObjectiveValue, 5);
        Assert.Equal(3.0, values[a], 5);
        Assert.Equal(0.5, values[b], 5);
    }

    [Fact]
    public void InfeasibleModelReportsNoResults()
    {
        var result = SolveMip(2, out var values, out _, out _);

        Assert.False(result.HasResults);
        Assert.Equal(RunTerminationStatus.Infeasible, result.TerminationStatus);
        Assert.Empty(values);
    }

    [Fact]
    public void RunStoppedByTheTimeLimitBeforeAnySolutionReportsNoResults()
    {
        var model = new Model();
        var a = model.AddVar("a", DecisionDomain.Integer, 0, 10);
        var b = model.AddVar("b", DecisionDomain.Integer, 0, 10);
        model.AddConstraint(3 * a + 5 * b >= 7.5);
        model.SetObjective(OptimizationSense.Minimize, 4 * a + 7 * b);

        var result = Solve(model, out var values, timeLimit: 0);

        Assert.False(result.HasResults);
        Assert.Equal(RunTerminationStatus.TimeLimit, result.TerminationStatus);
        Assert.Empty(values);
    }

    [Fact]
    public void BinaryVariableWithoutStartStaysWithinZeroAndOne()
    {
        // GridSolver adds binaries with the default upper bound Double.MaxValue.
        var model = new Model();
        var b = model.AddVar("b", DecisionDomain.Binary);
        model.AddConstraint(b <= 10);
        model.SetObjective(OptimizationSense.Maximize, 1 * b);

        var result = Solve(model, out var values);

        Assert.True(result.HasResults);
        Assert.Equal(1.0, result.FinalObjectiveValue, 5);
        Assert.Equal(1.0, values[b], 5);
    }

    [Fact]
    public void BoundOfARunStoppedAtTheTargetGapLiesBelowAMinimumWhoseConstantTermFlipsItsSign()
    {
        // A knapsack cover whose bound HiGHS leaves a few percent short when 5 % is enough.
        // Its own objective is positive; the constant term makes the whole one negative.
        var model = new Model();
        var costs = new[] { 23, 41, 17, 58, 36, 29, 47, 12, 54, 33 };
        var weights = new[] { 31, 19, 44, 27, 52, 16, 38, 49, 22, 35 };
        var x = costs.Select((_, i) => model.AddVar("x" + i, DecisionDomain.Binary, 0, 1)).ToArray();
        model.AddConstraint(Enumerable.Range(0, x.Length).Sum(i => weights[i] * x[i]) >= 150.5);
        model.SetObjective(OptimizationSense.Minimize, Enumerable.Range(0, x.Length).Sum(i => costs[i] * x[i]) - 100000);

        var result = Solve(model, out _, 0.05);

        Assert.True(result.FinalObjectiveValue < 0);
        Assert.True(result.FinalBestBound < result.FinalObjectiveValue, $"bound {result.FinalBestBound}, objective {result.FinalObjectiveValue}");
    }
}
