' Produces a sequence of Solution objects for a read-only collection of threat profiles.
Imports Dravotix.ReNCAT.Model

Namespace Results
    Public Interface ISolutionProvider
        Function GetSolutions(ByVal threats As IReadOnlyCollection(Of IThreatProfile)) As IEnumerable(Of Solution)
    End Interface
End Namespace
