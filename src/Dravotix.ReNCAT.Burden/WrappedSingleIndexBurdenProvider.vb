' Adapts a three-parameter burden provider whose type arguments are all IndexT to
' IBurdenProvider(Of IndexT). Every call, including the blue-sky burden and the burden detail, is
' forwarded straight to the wrapped provider with the same arguments. Results, exceptions and the
' facility statuses passed in all flow through unchanged.
Imports System

Friend Class WrappedSingleIndexBurdenProvider(Of IndexT)
    Implements IBurdenProvider(Of IndexT)

    ''' <summary>
    ''' It is not ReadOnly, but within this class only the constructor assigns it.
    ''' </summary>
    Private _inner As IBurdenProvider(Of IndexT, IndexT, IndexT)

    Public Sub New(ByVal innerProvider As IBurdenProvider(Of IndexT, IndexT, IndexT))
        _inner = innerProvider
    End Sub

    Public Function CalculateBurden(ByVal facilityStates As IFacilityStatusProvider(Of IndexT)) As Double Implements IBurdenProvider(Of IndexT).CalculateBurden
        Return _inner.CalculateBurden(facilityStates)
    End Function

    Public Function CalculateBlockBurden(ByVal facilityStates As IFacilityStatusProvider(Of IndexT), block As IndexT) As Double Implements IBurdenProvider(Of IndexT).CalculateBlockBurden
        Return _inner.CalculateBlockBurden(facilityStates, block)
    End Function

    Public Function CalculateBlockServiceBurden(ByVal facilityStates As IFacilityStatusProvider(Of IndexT), block As IndexT, service As IndexT) As Double Implements IBurdenProvider(Of IndexT).CalculateBlockServiceBurden
        Return _inner.CalculateBlockServiceBurden(facilityStates, block, service)
    End Function

    Public Function CalculateEffortToFacility(block As IndexT, facility As IndexT) As Double Implements IBurdenProvider(Of IndexT).CalculateEffortToFacility
        Return _inner.CalculateEffortToFacility(block, facility)
    End Function

    Public Function CalculateServiceBurden(ByVal facilityStates As IFacilityStatusProvider(Of IndexT), service As IndexT) As Double Implements IBurdenProvider(Of IndexT).CalculateServiceBurden
        Return _inner.CalculateServiceBurden(facilityStates, service)
    End Function

    Public Function CalculateBlueSkyBurden() As Double Implements IBurdenProvider(Of IndexT).CalculateBlueSkyBurden
        Return _inner.CalculateBlueSkyBurden()
    End Function

    Public Function GetBurdenDetail(ByVal facilityStates As IFacilityStatusProvider(Of IndexT)) As BurdenDetail(Of IndexT, IndexT) Implements IBurdenProvider(Of IndexT).GetBurdenDetail
        ' The detail comes from the inner provider as is, with block and service types both
        ' IndexT.
        Return _inner.GetBurdenDetail(facilityStates)
    End Function
End Class
