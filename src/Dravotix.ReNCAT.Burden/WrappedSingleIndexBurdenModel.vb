' Adapts a four-parameter burden model whose type arguments are all IndexT to the single-index
' IBurdenModel(Of IndexT) interface. Each property and method passes its arguments unchanged to
' the wrapped model and returns that result, so values and exceptions come from the inner model.
' The class is Friend, so only code in this assembly can create this wrapper.
Imports System.Collections.Generic
Imports Dravotix.MADS.GeoCoordinates

Friend Class WrappedSingleIndexBurdenModel(Of IndexT)
    Implements IBurdenModel(Of IndexT)

    ''' <summary>
    ''' Set once by the constructor and never replaced, so every call reaches the same inner model.
    ''' </summary>
    Private ReadOnly _inner As IBurdenModel(Of IndexT, IndexT, IndexT, IndexT)

    Public Sub New(ByVal innerModel As IBurdenModel(Of IndexT, IndexT, IndexT, IndexT))
        ' There is no null check, so a Nothing model is stored and fails only on the first
        ' forwarded call.
        _inner = innerModel
    End Sub

    Public ReadOnly Property Facilities As IEnumerable(Of IndexT) Implements IBurdenModel(Of IndexT).Facilities
        Get
            ' Passes on whatever sequence the inner model returns, without wrapping it.
            Return _inner.Facilities
        End Get
    End Property

    Public ReadOnly Property FacilityCategories As IEnumerable(Of IndexT) Implements IBurdenModel(Of IndexT).FacilityCategories
        Get
            Return _inner.FacilityCategories
        End Get
    End Property

    Public ReadOnly Property PopulationBlocks As IEnumerable(Of IndexT) Implements IBurdenModel(Of IndexT).PopulationBlocks
        Get
            Return _inner.PopulationBlocks
        End Get
    End Property

    Public ReadOnly Property ServiceCategories As IEnumerable(Of IndexT) Implements IBurdenModel(Of IndexT).ServiceCategories
        Get
            Return _inner.ServiceCategories
        End Get
    End Property

    Public Function GetFacilityCoordinates(facility As IndexT) As GeoCoordinate Implements IBurdenModel(Of IndexT).GetFacilityCoordinates
        Return _inner.GetFacilityCoordinates(facility)
    End Function

    Public Function GetZeroDistanceEffort(facility As IndexT) As Double Implements IBurdenModel(Of IndexT).GetZeroDistanceEffort
        Return _inner.GetZeroDistanceEffort(facility)
    End Function

    Public Function GetDistanceEffortPerFoot(facility As IndexT) As Double Implements IBurdenModel(Of IndexT).GetDistanceEffortPerFoot
        Return _inner.GetDistanceEffortPerFoot(facility)
    End Function

    ''' <summary>
    ''' The category comes back as IndexT because facility categories share the one index type in
    ''' this form.
    ''' </summary>
    Public Function GetFacilityCategory(facility As IndexT) As IndexT Implements IBurdenModel(Of IndexT).GetFacilityCategory
        Return _inner.GetFacilityCategory(facility)
    End Function

    Public Function GetBlockWeight(block As IndexT) As Double Implements IBurdenModel(Of IndexT).GetBlockWeight
        Return _inner.GetBlockWeight(block)
    End Function

    Public Function GetBlockCentroid(block As IndexT) As GeoCoordinate Implements IBurdenModel(Of IndexT).GetBlockCentroid
        Return _inner.GetBlockCentroid(block)
    End Function

    Public Function GetBlockAttainmentFactor(block As IndexT) As Double Implements IBurdenModel(Of IndexT).GetBlockAttainmentFactor
        Return _inner.GetBlockAttainmentFactor(block)
    End Function

    ''' <summary>
    ''' The argument order matches the inner method: facility category first, service category
    ''' second.
    ''' </summary>
    Public Function GetServiceLevel(facilityType As IndexT, serviceType As IndexT) As Double Implements IBurdenModel(Of IndexT).GetServiceLevel
        Return _inner.GetServiceLevel(facilityType, serviceType)
    End Function

    Public Function GetServiceWeight(serviceType As IndexT) As Double Implements IBurdenModel(Of IndexT).GetServiceWeight
        Return _inner.GetServiceWeight(serviceType)
    End Function
End Class
