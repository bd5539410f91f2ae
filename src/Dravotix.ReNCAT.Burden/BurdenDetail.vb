' Holds a finished block-by-service burden matrix, along with dictionaries that map blocks and
' services to its rows and columns and the per-block populations and per-service weights. It
' answers total, per-block, per-service and per-cell queries by summing rows or columns and
' dividing by population, weight or both. It returns 0 wherever a divisor is zero. The constructor
' stores the passed collections as given and checks no sizes, so every dictionary value must be a
' valid index into the matrix and the lists.
Imports System
Imports System.Collections.Generic

Public Class BurdenDetail(Of PopulationBlockT, ServiceCategoryT)
    Private ReadOnly _serviceToIndex As IReadOnlyDictionary(Of ServiceCategoryT, Integer)
    Private ReadOnly _serviceWeights As IReadOnlyList(Of Double)
    Private ReadOnly _blockToIndex As IReadOnlyDictionary(Of PopulationBlockT, Integer)
    Private ReadOnly _blockPopulations As IReadOnlyList(Of Double)
    ''' <summary>
    ''' Rows are block indexes and columns are service indexes. The loops use dictionary Count as
    ''' their bounds, so the dictionary values are taken to run from 0 to Count-1.
    ''' </summary>
    Private ReadOnly _blockServiceBurdens(,) As Double


    Public Sub New(ByVal blockToIndex As IReadOnlyDictionary(Of PopulationBlockT, Integer),
                   ByVal blockPopulations As IReadOnlyList(Of Double),
                   ByVal serviceToIndex As IReadOnlyDictionary(Of ServiceCategoryT, Integer),
                   ByVal serviceWeights As IReadOnlyList(Of Double),
                   ByVal blockServiceBurdens(,) As Double)
        Me._blockToIndex = blockToIndex
        Me._blockPopulations = blockPopulations
        Me._serviceToIndex = serviceToIndex
        Me._serviceWeights = serviceWeights
        Me._blockServiceBurdens = blockServiceBurdens
    End Sub


    ''' <summary>
    ''' Adds every cell with no population or weight division, so this raw total is not the sum of
    ''' CalculateBlockBurden or CalculateServiceBurden results.
    ''' </summary>
    Public Function CalculateTotalBurden() As Double
        Dim sum As Double = 0.0

        For Each block As Integer In Enumerable.Range(0, _blockToIndex.Count)
            sum += Enumerable.Range(0, _serviceToIndex.Count).Select(Function(s) _blockServiceBurdens(block, s)).Sum()
        Next

        Return sum
    End Function


    Public Function CalculateBlockBurden(ByVal block As PopulationBlockT) As Double
        Dim blockIndex As Integer

        ' An unknown block gives 0 here, while an unknown service makes the dictionary indexer
        ' below throw KeyNotFoundException.
        If Not _blockToIndex.TryGetValue(block, blockIndex) Then
            Return 0.0
        End If

        ' A zero-population block returns 0 instead of dividing by zero, which for Double would
        ' give NaN or infinity.
        If Me._blockPopulations(blockIndex) = 0.0 Then
            Return 0.0
        End If

        Dim blockServiceBurdenSum As Double = Enumerable.Range(0, _serviceToIndex.Count).Select(Function(s) _blockServiceBurdens(blockIndex, s)).Sum()

        ' Per-capita result: a row summing to 6.0 in a block of population 3.0 gives 2.0.
        Return blockServiceBurdenSum / _blockPopulations(blockIndex)
    End Function


    Public Function CalculateBlockServiceBurden(ByVal block As PopulationBlockT, ByVal service As ServiceCategoryT) As Double
        Dim blockIndex As Integer
        Dim serviceIndex As Integer
        Dim blockServiceBurden As Double

        If Not _blockToIndex.TryGetValue(block, blockIndex) Then
            Return 0.0
        End If

        If Me._blockPopulations(blockIndex) = 0.0 Then
            Return 0.0
        End If

        serviceIndex = _serviceToIndex(service)

        If Me._serviceWeights(serviceIndex) = 0.0 Then
            Return 0.0
        End If

        blockServiceBurden = Me._blockServiceBurdens(blockIndex, serviceIndex)

        ' Divides by population times service weight: a cell of 12.0 with population 4.0 and
        ' weight 1.5 gives 12 / 6 = 2.0.
        Return blockServiceBurden / (Me._blockPopulations(blockIndex) * Me._serviceWeights(serviceIndex))
    End Function


    Public Function CalculateServiceBurden(ByVal service As ServiceCategoryT) As Double
        Dim serviceIndex As Integer
        Dim serviceWeight As Double

        serviceIndex = _serviceToIndex(service)
        serviceWeight = Me._serviceWeights(serviceIndex)

        If serviceWeight = 0.0 Then
            Return 0.0
        End If

        Dim serviceBurden As Double = 0.0

        ' The column sum over all blocks is not divided by population. Only the weight divides it,
        ' so cells 2.0 and 4.0 with weight 2.0 give 3.0.
        For Each block As Integer In Enumerable.Range(0, _blockToIndex.Count)
            serviceBurden += Me._blockServiceBurdens(block, serviceIndex)
        Next

        serviceBurden /= serviceWeight

        Return serviceBurden
    End Function
End Class
