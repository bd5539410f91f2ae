Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Evaluation

    ''' <summary>
    ''' Turns facility service states into a burden. The aggregate form pairs each state with its
    ''' own weight.
    ''' </summary>
    Public Interface IBurdenCalculator

        ''' <summary>
        ''' Calculate the burden of an asset
        ''' </summary>
        Function CalculateBurden(ByVal facilityServiceStates As IFacilityServiceContext) As Double

        ''' <summary>
        ''' Calculate the aggregate burden, on the basis of asset-specific burdens and associated weights.
        ''' </summary>
        ''' <param name="weightedStates">Tuples of weights and associated facility service</param>
        Function CalculateAggregateBurden(weightedStates As IEnumerable(Of (weight As Double,
                                                                            facilityServiceStates As IFacilityServiceContext))) As Double

    End Interface
End Namespace
