Imports System.Threading
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Model
Imports JEGA.FrontEnd.Managed

''' <summary>
''' JEGA's evaluation callback: turns each design's variables into a candidate, evaluates it with the
''' model's evaluator and sets objective 0 to its cost and objective 1 to its burden. JEGA may call it
''' from several threads at once.
''' </summary>
Friend Class Evaluator
    Implements MEvaluationFunctor, IDisposable

    Private ReadOnly _evaluator As Evaluation.Evaluator
    Private ReadOnly _problem As RencatJegaProblem
    Private _evaluatedCount As Integer

    Public Sub New(model As Model.Model, problem As RencatJegaProblem, burdenCalculator As IBurdenCalculator)
        _evaluator = New Evaluation.Evaluator(model, burdenCalculator)
        _problem = problem
    End Sub

    Public ReadOnly Property EvaluatedCount As Integer
        Get
            Return Volatile.Read(_evaluatedCount)
        End Get
    End Property

    Public Function Evaluate(design As MDesign, injections As List(Of MDesign)) As Boolean Implements MEvaluationFunctor.Evaluate
        Dim result = _evaluator.Evaluate(New SolutionDataProvider(design, _problem))
        design.SetObjective(0, CDbl(result.Cost))
        design.SetObjective(1, result.Burden)
        Interlocked.Increment(_evaluatedCount)
        Return True
    End Function

    Public Function Evaluate(designs As DesignVector, injections As List(Of MDesign)) As Boolean Implements MEvaluationFunctor.Evaluate
        For Each design In designs
            Evaluate(design, injections)
        Next
        Return True
    End Function

    Public Function IsBatchEvaluator() As Boolean Implements MEvaluationFunctor.IsBatchEvaluator
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _evaluator.Dispose()
    End Sub
End Class
