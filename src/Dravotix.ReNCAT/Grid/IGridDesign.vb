' Describes a finished grid design through its total cost, lines, facilities, switches and
' subgrids. It adds queries for line loads and capacities, line and switch connectivity, facility
' activation and disconnection. It also inherits the in-service check of IFacilityServiceContext.
' Unlike IGridDataProvider, TotalCost here is a plain Decimal, so a design always reports a cost
' value.
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Model

Namespace Grid
    Public Interface IGridDesign
        Inherits IFacilityServiceContext

        ReadOnly Property TotalCost As Decimal

        ' Line-related
        ReadOnly Property AllLines As IEnumerable(Of PowerLine)

        Function IsLineNonCriticalLoadDisconnected(ByVal line As PowerLine) As Boolean

        Function GetLineEffectiveLoad_kW(ByVal line As PowerLine) As Double

        ''' <summary>
        ''' The result is nullable, so a line can have no capacity value at all, which is distinct
        ''' from a capacity of zero kW.
        ''' </summary>
        Function GetLineCapacity_kW(ByVal line As PowerLine) As Double?

        ReadOnly Property AllLineCapacityUpgrades As IEnumerable(Of LineUpgradeOption)

        Function LinesConnectedToLine(ByVal line As PowerLine) As IEnumerable(Of PowerLine)

        ' Facility-related
        ReadOnly Property AllFacilities As IEnumerable(Of Facility)

        ReadOnly Property GridFacilities As IEnumerable(Of GridFacility)

        ReadOnly Property PoweredFacilities As IEnumerable(Of GridFacility)

        Function IsFacilityDisconnected(ByVal facility As GridFacility) As Boolean
        Function DoesGridFacilityRequireActivation(ByVal facility As GridFacility) As Boolean

        Function IsGridFacilityActivated(ByVal facility As GridFacility) As Boolean

        ReadOnly Property FacilitiesWithoutSubGrid As IEnumerable(Of GridFacility)
        ReadOnly Property NonGridFacilities As IEnumerable(Of NonGridFacility)

        ReadOnly Property ActiveNonGridFacilities As IEnumerable(Of NonGridFacility)

        ' Switch-related
        Function IsSwitchClosed(ByVal [switch] As SimpleSwitch) As Boolean

        ''' <summary>
        ''' Returns nested collections, so the lines come grouped into separate inner collections
        ''' rather than as one flat list.
        ''' </summary>
        Function GetSwitchConnectedLines(ByVal [switch] As SimpleSwitch) As IReadOnlyCollection(Of IReadOnlyCollection(Of PowerLine))

        Function GetSwitchCost([switch] As SimpleSwitch) As Decimal
        ReadOnly Property AllSwitches As IEnumerable(Of SimpleSwitch)

        ReadOnly Property SubGrids As IReadOnlyCollection(Of ISubGrid)

    End Interface

End Namespace
