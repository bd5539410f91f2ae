''' <summary>
''' Burden provider contracts at three levels. The non-generic one gives only the blue-sky burden.
''' The generic one takes facility statuses and computes total, block, block-service and service
''' burdens, effort from a block to a facility, or a full burden detail. The single-index form makes
''' facilities, blocks and services share IndexT.
''' </summary>
Public Interface IBurdenProvider
    Function CalculateBlueSkyBurden() As Double
End Interface

Public Interface IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT)
    Inherits IBurdenProvider

    Function CalculateBurden(ByVal facilityStates As IFacilityStatusProvider(Of FacilityT)) As Double

    Function CalculateBlockBurden(ByVal facilityStates As IFacilityStatusProvider(Of FacilityT), ByVal block As PopulationBlockT) As Double

    Function CalculateBlockServiceBurden(ByVal facilityStates As IFacilityStatusProvider(Of FacilityT), ByVal block As PopulationBlockT, ByVal service As ServiceCategoryT) As Double

    ''' <summary>
    ''' Besides the inherited blue-sky burden, this is the only member that takes no facility
    ''' statuses.
    ''' </summary>
    Function CalculateEffortToFacility(ByVal block As PopulationBlockT, ByVal facility As FacilityT) As Double

    Function CalculateServiceBurden(ByVal facilityStates As IFacilityStatusProvider(Of FacilityT), ByVal service As ServiceCategoryT) As Double

    ''' <summary>
    ''' The returned BurdenDetail answers later queries from its stored matrix, so statuses are
    ''' supplied once rather than on each call.
    ''' </summary>
    Function GetBurdenDetail(ByVal facilityStates As IFacilityStatusProvider(Of FacilityT)) As BurdenDetail(Of PopulationBlockT, ServiceCategoryT)
End Interface

''' <summary>
''' Single-index form, where facilities, blocks and services share IndexT.
''' </summary>
Public Interface IBurdenProvider(Of IndexT)
    Inherits IBurdenProvider(Of IndexT, IndexT, IndexT)
End Interface
