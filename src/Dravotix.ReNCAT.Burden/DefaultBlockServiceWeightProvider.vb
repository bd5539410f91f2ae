''' <summary>
''' Block service weight provider that reports no per-block weights for any service and gives weight
''' 1.0 for every block and service pair, whatever the arguments.
''' </summary>
Public Class DefaultBlockServiceWeightProvider(Of BlockT, ServiceT)
    Implements IBlockServiceWeightProvider(Of BlockT, ServiceT)


    Public Function HasPerBlockWeightsForService(service As ServiceT) As Boolean _
          Implements IBlockServiceWeightProvider(Of BlockT, ServiceT).HasPerBlockWeightsForService

        Return False
    End Function


    Public Function GetBlockServiceWeight(block As BlockT, service As ServiceT) As Double _
      Implements IBlockServiceWeightProvider(Of BlockT, ServiceT).GetBlockServiceWeight

        Return 1.0
    End Function
End Class
