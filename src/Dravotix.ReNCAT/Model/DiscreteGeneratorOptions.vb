' Keeps a list of generator options that can be bought and hands it out through
' IGenerationOptionProvider. Options are stored in the order they were added.
Imports Dravotix.ReNCAT.Evaluation

Namespace Model
Public Class DiscreteGeneratorOptions
    Implements IGenerationOptionProvider
    ' Stores the new generators that can be purchased.

    Private ReadOnly _options As New List(Of GeneratorOption)

    Public Function AddGeneratorOption(name As String, cost As Decimal, capacity_kW As Double, tag As Object) As GeneratorOption
        Dim result As New GeneratorOption(name, cost, capacity_kW, tag)
        ' Duplicates are not checked, so the same details can be added more than once.
        Me._options.Add(result)
        Return result
    End Function

    Public Function GetGenerationOptions() As IReadOnlyCollection(Of GeneratorOption) Implements IGenerationOptionProvider.GetGenerationOptions
        Return Me._options
    End Function
End Class
End Namespace
