Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Burden

Namespace Model
''' <summary>
''' Maps from {<see cref="IPopulationBlock"/>...} to a weight value.
''' Applies to a specific service.
''' </summary>
Public Class BlockServiceWeights
    Implements IBlockServiceWeightProvider(Of IPopulationBlock, FacilityService)

    ''' <summary>
    ''' Services with at least one explicit block weight. Entries are never removed, so once a
    ''' service is flagged it stays flagged.
    ''' </summary>
    Private ReadOnly _servicesWithWeights As New HashSet(Of FacilityService)
    ''' <summary>
    ''' The tuple key compares both the block and the service through their own Equals.
    ''' </summary>
    Private ReadOnly _weights As New Dictionary(Of (Block As IPopulationBlock, Service As FacilityService), Double)

#Region "Population"
    ''' <summary>
    ''' Sets the weight value for the given population of blocks.
    ''' </summary>
    ''' <param name="block">Population Block</param>
    ''' <param name="service">Critical Service</param>
    ''' <param name="weight">Weight of importance: 0 to n</param>
    ''' <remarks>All blocks are considered to have a weight of 1 for a service until weights are specified.
    ''' If setting weights of a particular service, be aware that setting the weight of any single block for that service will flag that all blocks when queried for that service will return the specified weight value, even if the specified value is the same as all other services. This is everything, or nothing, until weights are specified.</remarks>
    Public Sub SetBlockServiceWeight(block As IPopulationBlock, service As FacilityService, weight As Double)
        ' Any call flags the service, including a weight of zero. From then on, blocks with no
        ' stored weight for it read as -1.0 instead of falling back to the default of 1.
        _servicesWithWeights.Add(service)
        _weights((block, service)) = weight
    End Sub
#End Region

#Region "Readonly Information"
    ''' <summary>
    ''' Determines if this instance has any weight values set for the given service.
    ''' </summary>
    ''' <param name="service">Service to check</param>
    ''' <returns>True if any weight values are set, else false.</returns>
    ''' <remarks>Becomes True only after the first weight value set, and remains True afterwards.
    ''' All blocks are considered to have a weight of 1 for a service until weights are specified.
    ''' If setting weights of a particular service, be aware that setting the weight of any single block for that service will flag that all blocks when queried for that service will return the specified weight value, even if the specified value is the same as all other services. This is everything, or nothing, until weights are specified.</remarks>
    Public Function HasPerBlockWeightsForService(service As FacilityService) As Boolean Implements IBlockServiceWeightProvider(Of IPopulationBlock, FacilityService).HasPerBlockWeightsForService
        Return _servicesWithWeights.Contains(service)
    End Function

    ''' <summary>
    ''' Gets the weight value for the given population of blocks.
    ''' </summary>
    ''' <param name="block">Population Block</param>
    ''' <param name="service">Critical Service</param>
    ''' <returns>Non-negative weight on importance.
    ''' -1.0 if weight for this block is not set.
    ''' </returns>
    Public Function GetBlockServiceWeight(block As IPopulationBlock, service As FacilityService) As Double Implements IBlockServiceWeightProvider(Of IPopulationBlock, FacilityService).GetBlockServiceWeight
        Dim weight As Double
        ' -1.0 marks a pair with no weight, as distinct from any nonnegative weight. Check
        ' HasPerBlockWeightsForService before reading this.
        If Not _weights.TryGetValue((block, service), weight) Then
            Return -1.0
        Else
            Return weight
        End If
    End Function
#End Region
End Class
End Namespace
