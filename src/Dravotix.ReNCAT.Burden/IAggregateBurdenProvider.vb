' Contract that combines burdens across scenarios, each pairing an event probability with a set of
' facility statuses.
Imports System.Collections.Generic

Public Interface IAggregateBurdenProvider(Of FacilityT)
    Function CalculateAggregateBurden(
        ByVal scenarios As IEnumerable(Of (EventProbability As Double, FacilityStatus As IFacilityStatusProvider(Of FacilityT)))) _
        As Double
End Interface
