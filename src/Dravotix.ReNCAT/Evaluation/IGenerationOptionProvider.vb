' Hands out the full set of generator options as a read-only collection.
Imports Dravotix.ReNCAT.Model

Namespace Evaluation
    Public Interface IGenerationOptionProvider
        Function GetGenerationOptions() As IReadOnlyCollection(Of Model.GeneratorOption)
    End Interface
End Namespace
