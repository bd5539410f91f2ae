' Builds a Model by creating a builder keyed by KeyT and passing that one builder through the
' provider's Add and Set methods in the fixed order below. The provider's linear solver factory is
' then attached, and the model the builder has accumulated is returned.
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Grid
Imports Dravotix.ReNCAT.Model


Namespace Construction
    Public Class ModelBuilder

        Public Shared Function FromProvider(Of KeyT)(provider As IModelDataProvider(Of KeyT)) As Model.Model

            Dim builder As New ModelBuilder(Of KeyT)

            provider.AddPowerLines(builder)

            provider.AddLineCapacityUpgrades(builder)
            provider.AddPowerSources(builder)
            provider.AddSwitches(builder)

            provider.AddFacilityCategories(builder)
            provider.AddFacilities(builder)
            provider.AddNonGridFacilities(builder)

            provider.AddServiceCategories(builder)

            provider.SetBenefitLevels(builder)

            provider.AddPopulationBlocks(builder)

            provider.AddNewPowerSourceOptions(builder)

            provider.AddThreats(builder)

            provider.SetBurdenParameters(builder)
            provider.AddCountBasedBurdenParameterOverrides(builder)

            provider.SetBlockServiceWeights(builder)

            ' The linear solver factory is set last, after all provider data has been added.
            builder.SetLinearSolverFactory(provider.ProvideLinearSolverFactory())

            ' The builder's model is returned as it is, with no further checks in this method.
            Return builder.Model
        End Function


    End Class
End Namespace
