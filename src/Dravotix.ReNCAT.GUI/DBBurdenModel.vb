Imports Dravotix.ReNCAT.Burden
Imports Dravotix.MADS
Imports DBEngine

''' <summary>
''' Burden model over a DBDataSet. A facility ID's sign tells which table holds it.
''' </summary>
Public Class DBBurdenModel
    Implements IBurdenModel(Of Integer)

    ''' <summary>
    ''' The dataset is the only state. Every member looks up its table by name on each call, and
    ''' nothing is cached in this class.
    ''' </summary>
    Private _data As DBDataSet

    Public Sub New(ByVal dataset As DBDataSet)
        _data = dataset
    End Sub


    ''' <summary>
    ''' IDs round-trip through GetFacilityRow: grid 7 stays 7 and looks up iFacilities 7, while
    ''' non-grid 7 becomes -7 and looks up iNonGridFacilities 7. The routing there treats 0 as
    ''' non-grid.
    ''' </summary>
    Public ReadOnly Property Facilities As System.Collections.Generic.IEnumerable(Of Integer) Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).Facilities
        Get
            ' Grid facilities keep their IDs and non-grid ones are negated, e.g. non-grid 7
            ' becomes -7. Grid facilities come first, and both tables are read again on each
            ' enumeration.
            Return DbUtilities.ActiveRows(_data.Tables("iFacilities")).Select(Function(row) CType(row("ID"), Integer)).Concat(DbUtilities.ActiveRows(_data.Tables("iNonGridFacilities")).Select(Function(row) -CType(row("ID"), Integer)))
        End Get
    End Property

    Public ReadOnly Property FacilityCategories As System.Collections.Generic.IEnumerable(Of Integer) Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).FacilityCategories
        Get
            Return DbUtilities.ActiveRows(_data.Tables("iFacilityCategories")).Select(Function(row) CType(row("ID"), Integer))
        End Get
    End Property

    Public ReadOnly Property PopulationBlocks As System.Collections.Generic.IEnumerable(Of Integer) Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).PopulationBlocks
        Get
            Return DbUtilities.ActiveRows(_data.Tables("iPopulationBlocks")).Select(Function(row As DBRow) CType(row("ID"), Integer))
        End Get
    End Property

    Public ReadOnly Property ServiceCategories As System.Collections.Generic.IEnumerable(Of Integer) Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).ServiceCategories
        Get
            ' Service categories come from iFacilityServices, the same table GetServiceWeight
            ' looks up by ID.
            Return DbUtilities.ActiveRows(_data.Tables("iFacilityServices")).Select(Function(row As DBRow) CType(row("ID"), Integer))
        End Get
    End Property

    Public Function GetServiceWeight(ByVal serviceType As Integer) As Double Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetServiceWeight
        ' Lookups is indexed by the service ID. Only a Nothing weight takes the 1.0 default, and a
        ' stored 2.5 returns 2.5 through CDbl.
        Dim weight As Object = _data.Tables("iFacilityServices").Lookups(serviceType)("Weight")
        ' A service without a weight counts as 1.0.
        Return If(weight IsNot Nothing, CDbl(weight), 1.0)
    End Function

    ''' <summary>
    ''' Latitude goes first and Longitude second into GeoCoordinate. A negative or zero ID reads the
    ''' non-grid table through GetFacilityRow.
    ''' </summary>
    Public Function GetFacilityCoordinates(ByVal facility As Integer) As MADS.GeoCoordinates.GeoCoordinate Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetFacilityCoordinates
        Dim row As DBRow = GetFacilityRow(facility)
        Return New GeoCoordinates.GeoCoordinate(CDbl(row("Latitude")), CDbl(row("Longitude")))
    End Function

    ''' <summary>
    ''' Zero-distance effort and effort per foot both come from the facility row and follow the sign
    ''' routing in GetFacilityRow.
    ''' </summary>
    Public Function GetZeroDistanceEffort(ByVal facility As Integer) As Double Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetZeroDistanceEffort
        Return CDbl(GetFacilityRow(facility)("ZeroDistanceEffort"))
    End Function

    Public Function GetDistanceEffortPerFoot(ByVal facility As Integer) As Double Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetDistanceEffortPerFoot
        Return CDbl(GetFacilityRow(facility)("EffortPerFootDistance"))
    End Function

    Public Function GetFacilityCategory(ByVal facility As Integer) As Integer Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetFacilityCategory
        Return CInt(GetFacilityRow(facility)("FacilityCategoryID"))
    End Function

    Public Function GetBlockWeight(ByVal block As Integer) As Double Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetBlockWeight
        ' A block's weight is its population.
        Return CDbl(_data.Tables("iPopulationBlocks").Lookups(block)("Population"))
    End Function

    ''' <summary>
    ''' The block position is the stored centroid, latitude first, in the same order used for
    ''' facilities.
    ''' </summary>
    Public Function GetBlockCentroid(ByVal block As Integer) As MADS.GeoCoordinates.GeoCoordinate Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetBlockCentroid
        Dim row As DBRow = _data.Tables("iPopulationBlocks").Lookups(block)
        Return New GeoCoordinates.GeoCoordinate(CDbl(row("CentroidLatitude")), CDbl(row("CentroidLongitude")))
    End Function

    ''' <summary>
    ''' Read through CDbl with no default, so a Nothing value gives 0.0.
    ''' </summary>
    Public Function GetBlockAttainmentFactor(ByVal block As Integer) As Double Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetBlockAttainmentFactor
        Return CDbl(_data.Tables("iPopulationBlocks").Lookups(block)("AttainmentFactor"))
    End Function

    ''' <summary>
    ''' The predicate must match both FacilityCategoryID and ServiceID. For example, category 3 with
    ''' service 5 reads the BenefitLevel of the row holding 3 and 5, and CInt runs on both columns
    ''' of every row scanned.
    ''' </summary>
    Public Function GetServiceLevel(ByVal facilityType As Integer, ByVal serviceType As Integer) As Double Implements Dravotix.ReNCAT.Burden.IBurdenModel(Of Integer).GetServiceLevel
        ' A pair with no row gives Nothing from Find, so the call then throws.
        Return CDbl(_data.Tables("iBenefitMap").Rows.Find(Function(r) CInt(r("FacilityCategoryID")) = facilityType AndAlso CInt(r("ServiceID")) = serviceType)("BenefitLevel"))
    End Function

    ''' <summary>
    ''' Every facility accessor goes through this helper, so the sign convention here and the
    ''' negation in Facilities must change together.
    ''' </summary>
    Private Function GetFacilityRow(ByVal facilityID As Integer) As DBRow
        ' IDs of zero or below go to the non-grid table with the sign flipped, e.g. -7 looks up 7;
        ' 0 also routes there.
        If facilityID <= 0 Then
            Return _data.Tables("iNonGridFacilities").Lookups(-facilityID)
        Else
            Return _data.Tables("iFacilities").Lookups(facilityID)
        End If
    End Function
End Class
