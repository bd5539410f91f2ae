' Declares a read-only view of one grid configuration. It answers per-line, per-facility and
' per-switch state questions and lists line upgrades, subgrid lines and generator purchases. It
' also inherits the in-service check of IFacilityServiceContext.
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Model

Namespace Construction

    Public Interface IGridDataProvider
        Inherits IFacilityServiceContext
        ''' <summary>
        ''' The cost is nullable, so an implementation can report no cost at all instead of zero.
        ''' </summary>
        ReadOnly Property TotalCost As Decimal?

        Function IsLineNonCriticalLoadDisconnected(ByVal line As PowerLine) As Boolean
        Function IsLinePowered(ByVal line As PowerLine) As Boolean
        Function IsLineHardened(ByVal line As PowerLine) As Boolean
        Function GetLineCapacityUpgrades() As IEnumerable(Of LineUpgradeOption)

        Function IsFacilityDisconnected(ByVal facility As GridFacility) As Boolean

        Function IsFacilityActivated(ByVal facility As Facility) As Boolean

        Function IsSwitchClosed(ByVal [switch] As SimpleSwitch) As Boolean

        ReadOnly Property SubGridCount As Integer
        Function GetSubGridLines(ByVal subgridIndex As Integer) As IEnumerable(Of Model.PowerLine)
        ''' <summary>
        ''' Each tuple ties a purchase to a power line and carries both the generator count and a
        ''' total cost.
        ''' </summary>
        Function GetGeneratorPurchases() As IEnumerable(Of (line As PowerLine, generator As GeneratorOption, numberOfGenerators As Integer, totalCost As Decimal))

    End Interface

End Namespace
