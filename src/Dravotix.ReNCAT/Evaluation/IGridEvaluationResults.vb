' Friend-only evaluation output: a total cost and weighted facility-service contexts, in the same
' tuple shape CalculateAggregateBurden accepts.
Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Evaluation
    Friend Interface IGridEvaluationResults
        ReadOnly Property TotalCost
        ReadOnly Property WeightedPowerContexts As IReadOnlyCollection(Of (weight As Double,
                                                                 facilityServiceStates As IFacilityServiceContext))
    End Interface
End Namespace
