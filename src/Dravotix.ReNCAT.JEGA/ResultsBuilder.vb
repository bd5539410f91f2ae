' Turns optimizer results into scored solutions. Each result is wrapped in a data provider that
' reads facility in-service flags from its variables, solved into a grid, and given an aggregate
' burden over the grid's weighted variants. The constructor does all the work, so GetSolutions
' only hands back the stored list.
Imports JEGA.FrontEnd.Managed
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Grid
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Results

Friend Class ResultsBuilder
    Implements ISolutionProvider

    Private ReadOnly _solutions As List(Of Solution)

    Public Sub New(model As Model.Model, jegaResults As SolutionVector, problemMap As RencatJegaProblem, burdenCalculator As IBurdenCalculator)
        _solutions = New List(Of Solution)(jegaResults.Count)

        Using solver As New GridSolver(model.Domain, model.AssessmentModel.NewGeneratorOptions, model.AssessmentModel.LineUpgradeOptions, model.AssessmentModel.Threats, model.AssessmentModel.LinearSolverFactory)
            For Each jegaSolution In jegaResults
                Dim provider As New SolutionDataProvider(jegaSolution, problemMap)
                Dim grid = solver.SolveForGrid(provider)

                ' Each grid variant contributes its key's weight paired with the variant itself as
                ' a service context.
                Dim burden = burdenCalculator.CalculateAggregateBurden(grid.GridVariants.Select(Function(kvp) (kvp.Key.Weight, CType(kvp.Value, IFacilityServiceContext))))
                _solutions.Add(New Solution(grid, burden))
            Next
        End Using

        ' Orders by ascending cost, breaking cost ties by ascending burden, which the pruning loop
        ' below depends on.
        _solutions.Sort(Function(sol1, sol2)
                            Dim bCompare = sol1.Cost.CompareTo(sol2.Cost)
                            If bCompare = 0 Then bCompare = sol1.Burden.CompareTo(sol2.Burden)
                            Return bCompare
                        End Function)

        If _solutions.Count > 1 Then
            Dim readIdx = 1
            Dim writeIdx = 0

            ' Keeps an entry only if its burden is below the last kept burden, or it exactly
            ' matches both cost and burden. For sorted (cost, burden) pairs (1,10), (2,12), (3,8),
            ' the result is (1,10), (3,8).
            While (readIdx < _solutions.Count)
                If _solutions(readIdx).Burden < _solutions(writeIdx).Burden OrElse _solutions(readIdx).Burden = _solutions(writeIdx).Burden AndAlso _solutions(readIdx).Cost = _solutions(writeIdx).Cost Then 'should not happen
                    writeIdx += 1
                    _solutions(writeIdx) = _solutions(readIdx)
                End If
                readIdx += 1
            End While
            ' Converts the last kept index into the count of kept entries, then trims everything
            ' after them.
            writeIdx += 1
            If writeIdx < _solutions.Count Then
                _solutions.RemoveRange(writeIdx, _solutions.Count - writeIdx)
            End If
        End If
    End Sub

    Public Function GetSolutions(threats As IReadOnlyCollection(Of IThreatProfile)) As IEnumerable(Of Solution) Implements ISolutionProvider.GetSolutions
        Return _solutions
    End Function
End Class

Friend Class SolutionDataProvider
    Implements ICandidateDataProvider

    ''' <summary>
    ''' Stores a variable lookup delegate, so providers built from a final solution or from a design
    ''' under evaluation share one lookup path.
    ''' </summary>
    Private ReadOnly _getVariable As Func(Of ULong, Double)
    Private ReadOnly _map As RencatJegaProblem

    Public Sub New(solution As MSolution, map As RencatJegaProblem)
        _getVariable = AddressOf solution.GetVariable
        _map = map
    End Sub

    ''' <summary>For a design that JEGA is evaluating.</summary>
    Public Sub New(design As MDesign, map As RencatJegaProblem)
        _getVariable = AddressOf design.GetVariable
        _map = map
    End Sub

    Public Function IsFacilityInService(facility As Facility) As Boolean Implements ICandidateDataProvider.IsFacilityInService
        Dim idx = _map.GetFacilityVariableIndex(facility)
        ' A negative index means the facility has no variable and counts as out of service;
        ' otherwise the variable must equal exactly 1.
        Return idx >= 0 AndAlso _getVariable(CULng(idx)) = 1
    End Function

End Class
