' Answers one yes-or-no question: whether a given facility is in service.
Imports Dravotix.ReNCAT.Model

Namespace Evaluation.Burden

    Public Interface IFacilityServiceContext
        Function IsFacilityInService(facility As Facility) As Boolean
    End Interface

End Namespace
