' Supplies two Double values for each facility: an effort at zero distance and an effort per foot.
Imports Dravotix.ReNCAT.Model

Namespace Evaluation.Burden

    Public Interface IFacilityBurdenParameterProvider

        Function GetZeroDistanceEffort(facility As Facility) As Double
        Function GetDistanceEffortPerFoot(facility As Facility) As Double

    End Interface

End Namespace
