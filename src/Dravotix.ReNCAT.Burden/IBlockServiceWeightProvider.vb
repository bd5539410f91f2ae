''' <summary>
''' Gives weights per block and service, and reports for each service whether per-block weights
''' exist.
''' </summary>
Public Interface IBlockServiceWeightProvider(Of BlockT, ServiceT)

    Function HasPerBlockWeightsForService(service As ServiceT) As Boolean

    Function GetBlockServiceWeight(block As BlockT, service As ServiceT) As Double
End Interface
