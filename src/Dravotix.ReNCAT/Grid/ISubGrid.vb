' Describes one subgrid through its lines and original power sources, the facilities it powers or
' leaves unpowered, added generation with its capacity and cost, and its critical and effective
' loads. It also gives disconnection costs and a total cost. Capacities and loads are Double
' values in kW, while every cost is Decimal.
Imports Dravotix.ReNCAT.Model

Namespace Grid
    Public Interface ISubGrid
        ReadOnly Property PowerLines As IReadOnlyCollection(Of PowerLine)

        ReadOnly Property OriginalPowerSources As IReadOnlyCollection(Of PowerSource)

        ReadOnly Property PoweredFacilities As IReadOnlyCollection(Of GridFacility)
        ReadOnly Property UnpoweredFacilities As IReadOnlyCollection(Of GridFacility)

        ReadOnly Property NewlyAddedGenerationCapacity_kW As Double
        ReadOnly Property NewlyAddedGenerationCost As Decimal
        ReadOnly Property TotalGenerationCapacity_kW As Double

        ReadOnly Property LinesWithDisconnectedNonCriticalLoads As IEnumerable(Of PowerLine)

        ReadOnly Property HardenedLines As IEnumerable(Of PowerLine)

        ReadOnly Property CostToDisconnectNonCriticalLineLoads As Decimal

        ReadOnly Property CostToDisconnectFacilityLoads As Decimal

        Function IncludesPowerLine(ByVal line As PowerLine) As Boolean
        ''' <summary>
        ''' Each tuple pairs a generator option with how many of it were added to this subgrid.
        ''' </summary>
        ReadOnly Property NewlyAddedGenerators As IEnumerable(Of (generator As GeneratorOption, count As Integer))

        ReadOnly Property CriticalLoad_kW As Double
        ReadOnly Property EffectiveLoad_kW As Double

        ReadOnly Property TotalCost As Decimal
    End Interface

End Namespace
