Imports System.Collections.Generic
Imports Dravotix.MADS.GeoCoordinates

''' <summary>
''' Input data for burden calculation. Separate type parameters let facilities, categories, blocks
''' and services use distinct key types.
''' </summary>
Public Interface IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)

    ReadOnly Property Facilities() As IEnumerable(Of FacilityT)

    ReadOnly Property FacilityCategories() As IEnumerable(Of FacilityCategoryT)

    ReadOnly Property PopulationBlocks() As IEnumerable(Of PopulationBlockT)

    ReadOnly Property ServiceCategories() As IEnumerable(Of ServiceCategoryT)

    ''' <summary>
    ''' Used with block centroids to give facility-to-block distances in feet.
    ''' </summary>
    Function GetFacilityCoordinates(ByVal facility As FacilityT) As GeoCoordinate

    ''' <summary>   Gets a constant factor by which to multiply eq. 2 result for the given facility. </summary>
    ''' <seealso cref="IEffortVariationProvider(Of FacilityT)"/>
    Function GetZeroDistanceEffort(ByVal facility As FacilityT) As Double

    ''' <summary>   Gets a multiplier on separation distance for the given facility. </summary>
    ''' <seealso cref="IEffortVariationProvider(Of FacilityT)"/>
    Function GetDistanceEffortPerFoot(ByVal facility As FacilityT) As Double

    Function GetFacilityCategory(ByVal facility As FacilityT) As FacilityCategoryT

    Function GetBlockWeight(ByVal block As PopulationBlockT) As Double

    Function GetBlockCentroid(ByVal block As PopulationBlockT) As GeoCoordinate

    Function GetBlockAttainmentFactor(ByVal block As PopulationBlockT) As Double

    ''' <summary>
    ''' The argument order is facility category first, then service category. With a single index
    ''' type, swapping them compiles silently.
    ''' </summary>
    Function GetServiceLevel(ByVal facilityType As FacilityCategoryT, ByVal serviceType As ServiceCategoryT) As Double

    Function GetServiceWeight(ByVal serviceType As ServiceCategoryT) As Double
End Interface

''' <summary>
''' Single-index form, where facilities, facility categories, blocks and services share IndexT.
''' </summary>
Public Interface IBurdenModel(Of IndexT)
    Inherits IBurdenModel(Of IndexT, IndexT, IndexT, IndexT)
End Interface
