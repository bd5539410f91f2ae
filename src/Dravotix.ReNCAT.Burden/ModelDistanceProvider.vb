''' <summary>
''' Distance provider that takes facility coordinates and block centroids from a burden model and
''' returns their separation via DistanceToCoordinateInFeet. The non-generic class exists for its
''' ForModel factory, which lets the four type arguments be inferred from the model rather than
''' written out.
''' </summary>
Public Class ModelDistanceProvider
    Public Shared Function ForModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)(model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)) _
      As ModelDistanceProvider(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)

        Return New ModelDistanceProvider(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)(model)
    End Function

    ''' <summary>
    ''' The private constructor leaves the non-generic class usable only through its shared factory.
    ''' </summary>
    Private Sub New()

    End Sub
End Class

Public Class ModelDistanceProvider(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)
    Implements IDistanceProvider(Of FacilityT, PopulationBlockT)

    Dim _model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)

    Public Sub New(model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT))
        _model = model
    End Sub

    Public Function GetDistanceBetween(facility As FacilityT, block As PopulationBlockT) As Double Implements IDistanceProvider(Of FacilityT, PopulationBlockT).GetDistanceBetween
        Dim blockCoords = _model.GetBlockCentroid(block)

        ' Measures from the facility's coordinates to the block centroid, asking the model for
        ' both on each call with no caching.
        Return _model.GetFacilityCoordinates(facility).DistanceToCoordinateInFeet(blockCoords)
    End Function
End Class
