' Scores a candidate solution in two steps. A GridSolver built from the model solves the
' candidate's grid. The weighted power contexts it produces then go to the injected burden
' calculator to get an aggregate burden. The evaluator owns the solver and disposes it, but it
' does not dispose the burden calculator.
Imports Dravotix.ReNCAT.Grid
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Model

Namespace Evaluation
    ''' <summary>
    ''' Captures the set of information and tools required to evaluate a candidate solution and assign a cost and a burden
    ''' </summary>
    Public Class Evaluator
        Implements IDisposable

        Private ReadOnly _gridSolver As GridSolver
        Private ReadOnly _burdenCalculator As IBurdenCalculator
        Private _disposed As Boolean = False

        Public Sub New(model As Model.Model, burdenCalculator As IBurdenCalculator)
            ' Threats with weight 0 are dropped before they reach the solver. For example, threat
            ' weights 0.5 and 0 leave only the first threat.
            _gridSolver = New GridSolver(model.Domain,
                                         model.AssessmentModel.NewGeneratorOptions,
                                         model.AssessmentModel.LineUpgradeOptions,
                                         model.AssessmentModel.Threats.Where(Function(t) t.Weight <> 0),
                                         model.AssessmentModel.LinearSolverFactory)
            _burdenCalculator = burdenCalculator
        End Sub

        ''' <summary>
        ''' Assigns a cost and a burden to the provided candidate solution.
        ''' </summary>
        Public Function Evaluate(candidate As ICandidateDataProvider) As EvaluationResult
            Dim results = _gridSolver.SolveForEvaluation(candidate)

            If results Is Nothing Then
                ' A Nothing result means the candidate could not be solved, so it gets the largest
                ' possible cost and an infinite burden.
                Return New EvaluationResult With {.Cost = Decimal.MaxValue, .Burden = Double.PositiveInfinity}
            End If

            Dim totalCost As Double = results.TotalCost
            Dim burden As Double = _burdenCalculator.CalculateAggregateBurden(results.WeightedPowerContexts)

            ' The cost is converted with CDec to fit the Decimal type of EvaluationResult.Cost.
            Return New EvaluationResult With {.Cost = CDec(totalCost), .Burden = burden}
        End Function

        ''' <summary>
        ''' The _disposed flag makes repeated calls do nothing. The solver is released only when
        ''' disposing is True, which is the path taken from Dispose().
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _gridSolver.Dispose()
                End If
                _disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
