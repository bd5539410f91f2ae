' Declares a set of steps that each fill one part of a ModelBuilder keyed by KeyT, covering lines,
' sources, switches, facilities, services, population, threats, upgrade options and burden
' settings. The interface itself fixes no order in which the Add and Set steps must be called.
Imports Dravotix.ANOMLE.SolverInterface

Namespace Construction
    Public Interface IModelDataProvider(Of KeyT)

        Sub AddPowerLines(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddPowerSources(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddSwitches(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddFacilityCategories(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddFacilities(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddNonGridFacilities(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddServiceCategories(ByVal builder As ModelBuilder(Of KeyT))

        Sub SetBenefitLevels(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddPopulationBlocks(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddThreats(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddNewPowerSourceOptions(ByVal builder As ModelBuilder(Of KeyT))
        Sub AddLineCapacityUpgrades(ByVal builder As ModelBuilder(Of KeyT))

        Sub SetBurdenParameters(ByVal builder As ModelBuilder(Of KeyT))

        Sub AddCountBasedBurdenParameterOverrides(ByVal builder As ModelBuilder(Of KeyT))

        Sub SetBlockServiceWeights(ByVal builder As ModelBuilder(Of KeyT))

        ''' <summary>
        ''' Returns a factory instead of one solver, so each call of the delegate can yield a
        ''' separate ISolver.
        ''' </summary>
        Function ProvideLinearSolverFactory() As Func(Of ISolver)
    End Interface
End Namespace
