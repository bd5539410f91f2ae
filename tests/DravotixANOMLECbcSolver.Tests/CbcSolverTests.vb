Imports System.IO
Imports Dravotix.ANOMLE
Imports Dravotix.ANOMLE.CbcSolver
Imports Dravotix.ANOMLE.SolverInterface

''' <summary>
''' Each test builds its own model and disposes its own solver, so no solver state carries over
''' between tests.
''' </summary>
Public Class CbcSolverTests

    ' min 3a + 2b  s.t.  a + b >= 3.5,  a integer in [0, 10],  b in [0, 1] (+ extra constraints).
    ' The LP relaxation gives a = 2.5, b = 1 (9.5); the integer optimum is a = 3, b = 0.5 (10).
    Private Shared Function Solve(extra As Func(Of DecisionVariable, ConstraintExpression), ByRef values As Dictionary(Of DecisionVariable, Double), ByRef a As DecisionVariable) As SolverResult
        ' The model is rebuilt on every call, so each test adds its extra constraint to a fresh
        ' copy of the base model.
        Dim model As New Model()
        ' The variable a goes back ByRef so the caller can read its value from the map by key; b
        ' is only found by its name.
        a = model.AddVar("a", DecisionDomain.Integer, 0, 10)
        Dim b = model.AddVar("b", DecisionDomain.Continuous, 0, 1)
        model.AddConstraint(a + b >= 3.5)
        ' The extra constraint gets the variable a so the caller can bound it; for example v <= 2
        ' limits a + b to at most 3, below the required 3.5.
        If extra IsNot Nothing Then model.AddConstraint(extra(a))
        model.SetObjective(OptimizationSense.Minimize, 3 * a + 2 * b)

        Using solver As New CbcSolver()
            ' Setup must succeed before the model is copied into the solver, so the test asserts
            ' it.
            Assert.True(solver.InitializeOptimizationSeries(TextWriter.Null))
            ' The returned variable-to-column map is what the extractor needs to turn column
            ' values back into model variables.
            Dim map = SolverPopulator.PopulateSolver(model, solver)
            ' A target gap of zero means the run only stops early on the time limit, so a finished
            ' run must report Optimal.
            solver.InitializeRun(New PhaseControlParameters With {.TargetGap = 0.0, .TimeLimitSeconds = 60})
            Dim result = solver.Solve()
            ' The dictionary is always assigned, so callers get an empty map rather than Nothing
            ' when there are no results.
            values = New Dictionary(Of DecisionVariable, Double)
            If result.HasResults Then ResultsExtractor.SaveResultsToMap(solver, DirectCast(map, Dictionary(Of DecisionVariable, Integer)), values)
            Return result
        End Using
    End Function

    <Fact>
    Public Sub SolvesMixedIntegerModelToItsOptimum()
        Dim values As Dictionary(Of DecisionVariable, Double) = Nothing
        Dim a As DecisionVariable = Nothing
        Dim result = Solve(Nothing, values, a)

        Assert.True(result.HasResults)
        Assert.Equal(RunTerminationStatus.Optimal, result.TerminationStatus)
        ' Since b <= 1, a must be at least 2.5, and as an integer a = 3; then b = 0.5 gives 9 + 1
        ' = 10, which beats a = 4, b = 0 at 12.
        Assert.Equal(10.0, result.FinalObjectiveValue, 6)
        Assert.Equal(3.0, values(a), 6)
        Assert.Equal(0.5, values.Single(Function(kv) kv.Key.Name = "b").Value, 6)
    End Sub

    <Fact>
    Public Sub InfeasibleModelReportsNoResults()
        Dim values As Dictionary(Of DecisionVariable, Double) = Nothing
        Dim a As DecisionVariable = Nothing
        ' With a <= 2 and b <= 1, a + b >= 3.5 cannot hold.
        Dim result = Solve(Function(v) v <= 2, values, a)

        Assert.False(result.HasResults)
        Assert.Equal(RunTerminationStatus.Infeasible, result.TerminationStatus)
    End Sub

    <Fact>
    Public Sub RunStoppedByTheTimeLimitBeforeAnIntegerSolutionReportsNoResults()
        ' A market-split model: four equalities over 36 binaries that CBC cannot settle in a second.
        Dim model As New Model()
        Dim x = Enumerable.Range(0, 36).Select(Function(j) model.AddVar("x" & j, DecisionDomain.Binary, 0, 1)).ToArray()
        ' The fixed seed gives the same coefficients on every run, so the test is repeatable.
        Dim rnd As New Random(7)
        For i = 1 To 4
            Dim coef = x.Select(Function(v) rnd.Next(100)).ToArray()
            ' Each right-hand side is half the coefficient sum using integer division, for example
            ' a sum of 201 gives 100.
            model.AddConstraint(Enumerable.Range(0, 36).Sum(Function(j) coef(j) * x(j)) = coef.Sum() \ 2)
        Next
        ' Writing 1 * v turns each variable into an expression so the values can be summed.
        model.SetObjective(OptimizationSense.Minimize, x.Sum(Function(v) 1 * v))

        Using solver As New CbcSolver()
            Assert.True(solver.InitializeOptimizationSeries(TextWriter.Null))
            SolverPopulator.PopulateSolver(model, solver)
            solver.InitializeRun(New PhaseControlParameters With {.TargetGap = 0.0, .TimeLimitSeconds = 1})
            Dim result = solver.Solve()

            Assert.False(result.HasResults)
            Assert.Equal(RunTerminationStatus.TimeLimit, result.TerminationStatus)
        End Using
    End Sub
End Class
