Imports System.IO
Imports Dravotix.ANOMLE.GurobiSolver

Public Class GurobiSolverTests

    <Fact>
    Public Sub LicenceRefusalMakesInitializationFail()
        ' GridSolver's sequence: a False start is disposed and reported as "Unable to initialize solver".
        Dim solver As New GurobiSolver()
        Assert.False(solver.InitializeOptimizationSeries(TextWriter.Null))
        solver.Dispose()
    End Sub
End Class
