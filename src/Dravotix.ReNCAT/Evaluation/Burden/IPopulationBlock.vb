' Describes a population block by its name, a GeoCoordinate centroid, two Double factors and an
' untyped Tag.
Imports Dravotix.MADS.GeoCoordinates

Namespace Evaluation.Burden

    Public Interface IPopulationBlock
        ReadOnly Property Name As String
        ReadOnly Property Centroid As GeoCoordinate
        ReadOnly Property AttainmentFactor As Double
        ReadOnly Property Weight As Double
        ReadOnly Property Tag As Object
    End Interface

End Namespace
