' Gives the upgrade options for one power line, or all options as one sequence.
Imports Dravotix.ReNCAT.Model

Namespace Evaluation
    Public Interface ILineUpgradeOptionProvider
        Function GetLineUpgradeOptions(ByVal line As PowerLine) As IReadOnlyCollection(Of LineUpgradeOption)
        Function GetAllUpgradeOptions() As IEnumerable(Of LineUpgradeOption)
    End Interface
End Namespace
