Imports Dravotix.ReNCAT.Burden
Imports Dravotix.ReNCAT.Model
Imports Dravotix.MADS.GeoCoordinates

Namespace Evaluation.Burden
''' <summary>
''' Provides for calculating a number of variants on the 'burden' of different states of a grid.
''' </summary>
Public Class BurdenCalculator
    Implements IBurdenCalculator

    ''' <summary>
    ''' Adapts the model to the IBurdenModel shape that the inner calculator reads.
    ''' </summary>
    Private ReadOnly _modelWrapper As BurdenModelWrapper
    ''' <summary>
    ''' All burden arithmetic happens here. This class only wraps each IFacilityServiceContext in a
    ''' ServiceContextWrapper before handing it on.
    ''' </summary>
    Private ReadOnly _innerCalculator As Dravotix.ReNCAT.Burden.BurdenCalculator(Of Facility, FacilityCategory, IPopulationBlock, FacilityService)

    ''' <summary>
    ''' Friend constructor, so instances are created only within this assembly.
    ''' </summary>
    Friend Sub New(model As Model.Model)
        Me.Model = model
        _modelWrapper = New BurdenModelWrapper(model)


        ' The inner calculator reads the model through the wrapper and takes the count-varying
        ' effort and block-service weight providers from the assessment model. The third argument
        ' is passed as Nothing.
        _innerCalculator = ReNCAT.Burden.BurdenCalculator.FromModelAndVariationProvider(_modelWrapper, model.AssessmentModel.CountVaryingEffortProvider, Nothing, model.AssessmentModel.BlockServiceWeightProvider)
    End Sub

    ''' <summary>
    ''' Calculates the 'burden' of the provided facility-state scenario over the whole area.
    ''' </summary>
    ''' <param name="facilityStates">State of the facilities and their availability to provide service</param>
    ''' <returns>Total burden experienced by the area</returns>
    Public Function CalculateBurden(facilityStates As IFacilityServiceContext) As Double Implements IBurdenCalculator.CalculateBurden
        ' A new wrapper is made on every call, so nothing is kept between calls.
        Return _innerCalculator.CalculateBurden(New ServiceContextWrapper(facilityStates))
    End Function

    Public Function CalculateAggregateBurden(weightedStates As IEnumerable(Of (Double, IFacilityServiceContext))) As Double Implements IBurdenCalculator.CalculateAggregateBurden

        ' Select is lazy, so each context is wrapped as the inner calculator enumerates it, and
        ' each weight passes through unchanged. CType is needed because a tuple of
        ' ServiceContextWrapper does not convert implicitly to a tuple of the interface;
        ' ValueTuple has no variance.
        Return _innerCalculator.CalculateAggregateBurden(
                weightedStates.Select(
                    Function(ws) (ws.Item1, CType(New ServiceContextWrapper(ws.Item2), IFacilityStatusProvider(Of Facility)))))

    End Function

    ''' <summary>
    ''' Calculates the 'blue sky' burden for the model within which this service calculator exists.
    ''' </summary>
    Public Function CalculateBlueSkyBurden() As Double
        Return _innerCalculator.CalculateBlueSkyBurden()
    End Function

    ''' <summary>
    ''' Calculates the 'burden' to the provided population block caused by set of facilities that are unable to provide service.
    ''' </summary>
    ''' <param name="facilityStates">ServiceProvider object containing information about the state of facilities in service</param>
    ''' <param name="block">The block for which the burden will be calculated</param>
    ''' <returns>Double value representing the 'burden' of the 'null' facilities on the provided block.</returns>
    ''' <remarks>Null facilities form the Empty set for the purposes of this calculation</remarks>
    Public Function CalculateBlockBurden(facilityStates As IFacilityServiceContext, block As IPopulationBlock) As Double
        Return _innerCalculator.CalculateBlockBurden(New ServiceContextWrapper(facilityStates), block)
    End Function

    ''' <summary>
    ''' Calculates the service burden to the provided population block caused by the failure of the given service by facilities that are unable to provide service.
    ''' </summary>
    ''' <param name="facilityStates">State of the facilities being evaluated and the status of their availability to provide service. Represents the grid state pertaining to this burden calculation.</param>
    ''' <param name="block">Population block for which the burden will be calculated.</param>
    ''' <param name="service">Service for which the burden will be calculated.</param>
    ''' <returns>Double value representing the 'burden' of the 'null' facilities providing the given service to the provided block.</returns>
    ''' <remarks>Null facilities form the Empty set for the purposes of this calculation</remarks>
    Public Function CalculateBlockServiceBurden(facilityStates As IFacilityServiceContext, block As IPopulationBlock, service As FacilityService) As Double
        ' Only this method short-circuits on weight. A block with weight 0 returns 0 without
        ' calling the inner calculator, and negative weights still go through.
        If block.Weight = 0 Then
            Return 0
        End If

        Return _innerCalculator.CalculateBlockServiceBurden(New ServiceContextWrapper(facilityStates), block, service)
    End Function

    ''' <summary>
    ''' Effort depends only on the block and the facility, not on any facility state.
    ''' </summary>
    Public Function CalculateEffortToFacility(block As IPopulationBlock, facility As Facility) As Double
        Return _innerCalculator.CalculateEffortToFacility(block, facility)
    End Function

    ''' <summary>
    ''' Calculates the 'burden' of the provided facility-state scenario for a selected service over the whole area containing unserved communities.
    ''' </summary>
    ''' <param name="facilityStates">
    ''' ServiceProvider object containing information about the
    ''' availability of facilities to provide service
    ''' </param>
    ''' <param name="service">Service for which burden effect will be determined</param>
    ''' <returns>Total service burden experienced by the area</returns>
    ''' <remarks>Null facilities form the Empty set for the purposes of this calculation</remarks>
    Public Function CalculateServiceBurden(facilityStates As IFacilityServiceContext, service As FacilityService) As Double
        Return _innerCalculator.CalculateServiceBurden(New ServiceContextWrapper(facilityStates), service)
    End Function

    ''' <summary>
    ''' Gets the detail of the 'burden' of the provided facility-state scenario over the whole area.
    ''' </summary>
    ''' <param name="facilityStates">
    ''' ServiceProvider object containing information about the
    ''' availability of facilities to provide service
    ''' </param>
    ''' <returns>Burden detail for the population blocks and services of the area</returns>
    Public Function GetBurdenDetail(facilityStates As IFacilityServiceContext) As BurdenDetail(Of IPopulationBlock, FacilityService)
        Return _innerCalculator.GetBurdenDetail(New ServiceContextWrapper(facilityStates))
    End Function

    Public ReadOnly Property Model As Model.Model

End Class

''' <summary>
''' Each member reads from Model when it is called, so the wrapper never holds a snapshot of the
''' model's collections.
''' </summary>
Friend Class BurdenModelWrapper
    Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService)

    Public ReadOnly Property Model As Model.Model

    Public Sub New(model As Model.Model)
        Me.Model = model
    End Sub


    Public ReadOnly Property Facilities As IEnumerable(Of Facility) Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).Facilities
        Get
            Return Model.Domain.AllFacilities
        End Get
    End Property

    Public ReadOnly Property PopulationBlocks As IEnumerable(Of IPopulationBlock) Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).PopulationBlocks
        Get
            Return Model.AssessmentModel.PopulationBlocks
        End Get
    End Property



    Public ReadOnly Property ServiceCategories As IEnumerable(Of FacilityService) Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).ServiceCategories
        Get
            ' Services with weight 0 or less are excluded, so they never add to burden. The filter
            ' runs again on each enumeration.
            Return Model.Services.ServiceCategories.Where(Function(service) service.Weight > 0)
        End Get
    End Property

    Public Function GetServiceWeight(serviceType As FacilityService) As Double Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetServiceWeight
        ' Returned as stored; no range is checked here.
        Return serviceType.Weight
    End Function

    Public ReadOnly Property FacilityCategories As IEnumerable(Of FacilityCategory) Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).FacilityCategories
        Get
            Return Model.Domain.FacilityCategories
        End Get
    End Property

    Public Function GetFacilityCoordinates(facility As Facility) As GeoCoordinate Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetFacilityCoordinates
        Return facility.Coordinates
    End Function

    Public Function GetFacilityCategory(facility As Facility) As FacilityCategory Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetFacilityCategory
        Return facility.Category
    End Function

    Public Function GetZeroDistanceEffort(facility As Facility) As Double Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetZeroDistanceEffort
        ' Effort parameters are per facility and come from the assessment model's burden
        ' parameters.
        Return Model.AssessmentModel.FacilityBurdenParameters.GetZeroDistanceEffort(facility)
    End Function

    Public Function GetDistanceEffortPerFoot(facility As Facility) As Double Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetDistanceEffortPerFoot
        Return Model.AssessmentModel.FacilityBurdenParameters.GetDistanceEffortPerFoot(facility)
    End Function

    Public Function GetBlockWeight(block As IPopulationBlock) As Double Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetBlockWeight
        Return block.Weight
    End Function

    Public Function GetBlockCentroid(block As IPopulationBlock) As GeoCoordinate Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetBlockCentroid
        Return block.Centroid
    End Function

    Public Function GetBlockAttainmentFactor(block As IPopulationBlock) As Double Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetBlockAttainmentFactor
        Return block.AttainmentFactor
    End Function

    Public Function GetServiceLevel(facilityType As FacilityCategory, serviceType As FacilityService) As Double Implements IBurdenModel(Of Facility, FacilityCategory, IPopulationBlock, FacilityService).GetServiceLevel
        ' Service level is the benefit that a facility of this category gives to the service.
        Return Model.Services.GetBenefit(facilityType, serviceType)
    End Function
End Class
End Namespace
