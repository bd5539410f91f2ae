Imports Dravotix.MADS.GeoCoordinates
Imports Dravotix.ReNCAT.Burden

Public Class BurdenCalculatorTests

    ' One block (weight 2, attainment 1) and two facilities of one category at the block's
    ' centroid, so the effort is the zero-distance effort: 4 for A, 2 for B. One service of
    ' weight 1 and level 1. Service level of a facility = level * attainment / (weight * effort):
    ' A gives 1/8, B gives 1/4; the burden is 1 over the sum of the levels of those in service.
    Private Class TwoFacilityModel
        Implements IBurdenModel(Of String)

        Private ReadOnly _here As New GeoCoordinate(35.0, -106.0)

        Public ReadOnly Property Facilities As IEnumerable(Of String) Implements IBurdenModel(Of String, String, String, String).Facilities
            Get
                Return {"A", "B"}
            End Get
        End Property
        Public ReadOnly Property FacilityCategories As IEnumerable(Of String) Implements IBurdenModel(Of String, String, String, String).FacilityCategories
            Get
                Return {"Store"}
            End Get
        End Property
        Public ReadOnly Property PopulationBlocks As IEnumerable(Of String) Implements IBurdenModel(Of String, String, String, String).PopulationBlocks
            Get
                Return {"Block"}
            End Get
        End Property
        Public ReadOnly Property ServiceCategories As IEnumerable(Of String) Implements IBurdenModel(Of String, String, String, String).ServiceCategories
            Get
                Return {"Food"}
            End Get
        End Property
        Public Function GetFacilityCoordinates(facility As String) As GeoCoordinate Implements IBurdenModel(Of String, String, String, String).GetFacilityCoordinates
            Return _here
        End Function
        Public Function GetZeroDistanceEffort(facility As String) As Double Implements IBurdenModel(Of String, String, String, String).GetZeroDistanceEffort
            Return If(facility = "A", 4.0, 2.0)
        End Function
        Public Function GetDistanceEffortPerFoot(facility As String) As Double Implements IBurdenModel(Of String, String, String, String).GetDistanceEffortPerFoot
            Return 0.001
        End Function
        Public Function GetFacilityCategory(facility As String) As String Implements IBurdenModel(Of String, String, String, String).GetFacilityCategory
            Return "Store"
        End Function
        Public Function GetBlockWeight(block As String) As Double Implements IBurdenModel(Of String, String, String, String).GetBlockWeight
            Return 2.0
        End Function
        Public Function GetBlockCentroid(block As String) As GeoCoordinate Implements IBurdenModel(Of String, String, String, String).GetBlockCentroid
            Return _here
        End Function
        Public Function GetBlockAttainmentFactor(block As String) As Double Implements IBurdenModel(Of String, String, String, String).GetBlockAttainmentFactor
            Return 1.0
        End Function
        Public Function GetServiceLevel(facilityType As String, serviceType As String) As Double Implements IBurdenModel(Of String, String, String, String).GetServiceLevel
            Return 1.0
        End Function
        Public Function GetServiceWeight(serviceType As String) As Double Implements IBurdenModel(Of String, String, String, String).GetServiceWeight
            Return 1.0
        End Function
    End Class

    Private Class OnlyA
        Implements IFacilityStatusProvider(Of String)
        Public Function FacilityServiceScalingFactor(facility As String) As Double Implements IFacilityStatusProvider(Of String).FacilityServiceScalingFactor
            Return If(facility = "A", 1.0, 0.0)
        End Function
    End Class

    <Fact>
    Public Sub BurdenMatchesHandWorkedValues()
        Dim calculator = BurdenCalculator.FromModel(New TwoFacilityModel())

        ' Both in service: 1 / (1/8 + 1/4) = 8/3; only A: 8.
        Assert.Equal(8.0 / 3.0, calculator.CalculateBlueSkyBurden(), 9)
        Assert.Equal(8.0, calculator.CalculateBurden(New OnlyA()), 9)
        ' The block burden takes the block weight out again: 8 / 2.
        Assert.Equal(4.0, calculator.CalculateBlockBurden(New OnlyA(), "Block"), 9)
        ' Weighted scenarios: 0.5 * 8/3 + 0.5 * 8 = 16/3; a zero-weight scenario adds nothing.
        Dim scenarios = {(0.5, CType(New BlueSkyFacilityStatusProvider(Of String)(), IFacilityStatusProvider(Of String))),
                         (0.5, CType(New OnlyA(), IFacilityStatusProvider(Of String))),
                         (0.0, CType(New OnlyA(), IFacilityStatusProvider(Of String)))}
        Assert.Equal(16.0 / 3.0, calculator.CalculateAggregateBurden(scenarios), 9)
        ' Effort to a facility is its zero-distance effort over the attainment factor.
        Assert.Equal(4.0, calculator.CalculateEffortToFacility("Block", "A"), 9)
    End Sub
End Class
