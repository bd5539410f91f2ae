Imports Dravotix.ANOMLE.CbcSolver
Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Grid
Imports Dravotix.ReNCAT.Model

''' <summary>
''' A small grid solved by hand. Line A holds a 100 kW source and is joined to line B by switch SW
''' (closed costs 10, open 0); line C stands alone. Hospital F1 (30 kW, effort 2) is on B, hospital
''' F2 (40 kW, effort 1) on C, and shelter N (no grid, free, effort 4) is always in service. A 50 kW
''' generator costs 100. Threat T1 (weight 0.5) breaks nothing, T2 (weight 0.5) breaks one line.
''' One service; blocks of weight 1 and 2, attainment 1, so the burden of a state is
''' 3 / (sum of 1/effort over the facilities in service): N alone 12, N+F1 4, N+F1+F2 12/7.
''' </summary>
Public Class GridSolverTests

    Private Class Provider
        Implements IModelDataProvider(Of String)

        Public HardeningCostA As Decimal? = 50D
        Public LineBrokenByT2 As String = "A"
        ''' <summary>Adds depot F3 (10 kW, no service) on B, broken by T2; Nothing leaves it out.</summary>
        Public DepotEligible As Boolean? = Nothing
        ''' <summary>Gives A a 20 kW capacity with a 50 kW upgrade (cost 30), and B 100 kW.</summary>
        Public CapacityOnA As Boolean = False

        Public Sub AddPowerLines(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddPowerLines
            b.AddPowerLine("A", "A", 0, False, 0D, HardeningCostA, capacity_kW:=If(CapacityOnA, 20.0, CType(Nothing, Double?)))
            b.AddPowerLine("B", "B", 0, False, 0D, capacity_kW:=If(CapacityOnA, 100.0, CType(Nothing, Double?)))
            b.AddPowerLine("C", "C", 0, False, 0D)
        End Sub

        Public Sub AddLineCapacityUpgrades(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddLineCapacityUpgrades
            If CapacityOnA Then b.AddLineCapacityUpgrade("U", "A", 30D, 50.0)
        End Sub

        Public Sub AddPowerSources(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddPowerSources
            b.AddPowerSource("S", "S", 100.0, "A")
        End Sub

        Public Sub AddSwitches(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddSwitches
            b.AddSimpleSwitch("SW", "SW", "A", "B", 10D, 0D)
        End Sub

        Public Sub AddFacilityCategories(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddFacilityCategories
            b.AddFacilityCategory("Hospital", "Hospital", True)
            b.AddFacilityCategory("Depot", "Depot", True)
            b.AddFacilityCategory("Shelter", "Shelter", False)
        End Sub

        Public Sub AddFacilities(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddFacilities
            b.AddFacility("F1", "F1", "Hospital", 35.0, -106.0, "B", 30.0, False, 0D, 0D)
            b.AddFacility("F2", "F2", "Hospital", 35.0, -106.1, "C", 40.0, False, 0D, 0D)
            If DepotEligible.HasValue Then b.AddFacility("F3", "F3", "Depot", 35.1, -106.0, "B", 10.0, DepotEligible.Value, 5D, 0D)
        End Sub

        Public Sub AddNonGridFacilities(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddNonGridFacilities
            b.AddNonGridFacility("N", "N", "Shelter", 35.1, -106.1, 0D)
        End Sub

        Public Sub AddServiceCategories(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddServiceCategories
            b.AddServiceCategory("Health", "Health", 1.0)
        End Sub

        Public Sub SetBenefitLevels(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).SetBenefitLevels
            b.SetBenefitLevel("Hospital", "Health", 1.0)
            b.SetBenefitLevel("Shelter", "Health", 1.0)
            b.SetBenefitLevel("Depot", "Health", 0.0)
        End Sub

        Public Sub AddPopulationBlocks(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddPopulationBlocks
            b.AddPopulationBlock("P1", "P1", 35.05, -106.05, 1.0, 1.0)
            b.AddPopulationBlock("P2", "P2", 35.0, -106.05, 1.0, 2.0)
        End Sub

        Public Sub AddNewPowerSourceOptions(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddNewPowerSourceOptions
            b.AddNewPowerSourceOption("G", "G", 100D, 50.0)
        End Sub

        Public Sub AddThreats(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddThreats
            b.AddThreat("T1", 0.5, {}, {}, {})
            b.AddThreat("T2", 0.5, If(DepotEligible.HasValue, {"F3"}, {}), {}, {LineBrokenByT2})
        End Sub

        Public Sub SetBurdenParameters(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).SetBurdenParameters
            b.SetGridFacilityBurdenParameters("F1", 2.0, 0.0)
            b.SetGridFacilityBurdenParameters("F2", 1.0, 0.0)
            If DepotEligible.HasValue Then b.SetGridFacilityBurdenParameters("F3", 1.0, 0.0)
            b.SetNonGridFacilityBurdenParameters("N", 4.0, 0.0)
        End Sub

        Public Sub AddCountBasedBurdenParameterOverrides(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).AddCountBasedBurdenParameterOverrides
        End Sub

        Public Sub SetBlockServiceWeights(b As ModelBuilder(Of String)) Implements IModelDataProvider(Of String).SetBlockServiceWeights
        End Sub

        Public Function ProvideLinearSolverFactory() As Func(Of ISolver) Implements IModelDataProvider(Of String).ProvideLinearSolverFactory
            Return Function() New CbcSolver()
        End Function
    End Class

    ''' <summary>The candidate: the named facilities are to be kept in service.</summary>
    Private Class Candidate
        Implements ICandidateDataProvider
        Private ReadOnly _names As String()
        Public Sub New(ParamArray names As String())
            _names = names
        End Sub
        Public Function IsFacilityInService(facility As Facility) As Boolean Implements IFacilityServiceContext.IsFacilityInService
            Return _names.Contains(facility.Name)
        End Function
    End Class

    Private Shared Function Evaluate(provider As Provider, ParamArray names As String()) As EvaluationResult
        Dim model = ModelBuilder.FromProvider(provider)
        Using evaluator As New Evaluator(model, model.AssessmentModel.EvaluationBurdenCalculator)
            Return evaluator.Evaluate(New Candidate(names))
        End Using
    End Function

    Private Shared Function SolveForGrid(provider As Provider, ParamArray names As String()) As (Dravotix.ReNCAT.Model.Model, IMultiGridDesign)
        Dim model = ModelBuilder.FromProvider(provider)
        Dim a = model.AssessmentModel
        Using solver As New GridSolver(model.Domain, a.NewGeneratorOptions, a.LineUpgradeOptions, a.Threats, a.LinearSolverFactory)
            Return (model, solver.SolveForGrid(New Candidate(names)))
        End Using
    End Function

    <Fact>
    Public Sub EvaluateGivesHandWorkedCostAndBurden()
        ' F1 on B under both threats: close SW (10) and harden A (50) beats a generator on B (100).
        Dim r = Evaluate(New Provider(), "F1")
        Assert.Equal(60D, r.Cost)
        Assert.Equal(4.0, r.Burden, 6)
        ' F2 on C as well needs a generator on C (100).
        r = Evaluate(New Provider(), "F1", "F2")
        Assert.Equal(160D, r.Cost)
        Assert.Equal(12.0 / 7.0, r.Burden, 6)
    End Sub

    <Fact>
    Public Sub SolveForGridGivesHandWorkedDesign()
        Dim result = SolveForGrid(New Provider(), "F1")
        Dim d = result.Item1.Domain, grid = result.Item2.BaseGrid
        Assert.Equal(60D, grid.TotalCost)
        Assert.True(grid.IsSwitchClosed(d.Switches.Single()))
        Dim subgrid = grid.SubGrids.Single()
        Assert.Equal({"A", "B"}, subgrid.PowerLines.Select(Function(L) L.Name).OrderBy(Function(n) n))
        Assert.Equal({"A"}, subgrid.HardenedLines.Select(Function(L) L.Name))
        Assert.Equal(100.0, subgrid.TotalGenerationCapacity_kW)
        Assert.Equal({"F1"}, grid.PoweredFacilities.Select(Function(f) f.Name))
        Assert.Equal(2, result.Item2.GridVariants.Count)
        For Each v In result.Item2.GridVariants.Values
            Assert.True(v.IsFacilityInService(d.GridFacilities.Single(Function(f) f.Name = "F1")))
            Assert.False(v.IsFacilityInService(d.GridFacilities.Single(Function(f) f.Name = "F2")))
            Assert.Equal(4.0, result.Item1.AssessmentModel.BurdenDetailProvider.CalculateBurden(v), 6)
        Next
    End Sub

    <Fact>
    Public Sub ThreatToALineIsMetByHardeningOrOtherSupply()
        ' A cannot be hardened: B gets its own generator and SW stays open.
        Dim r = SolveForGrid(New Provider With {.HardeningCostA = Nothing}, "F1")
        Assert.Equal(100D, r.Item2.BaseGrid.TotalCost)
        Assert.False(r.Item2.BaseGrid.IsSwitchClosed(r.Item1.Domain.Switches.Single()))
        Assert.Equal(50.0, r.Item2.BaseGrid.SubGrids.Single(Function(s) s.PowerLines.Any(Function(L) L.Name = "B")).NewlyAddedGenerationCapacity_kW)
        ' The threat breaks F1's own line, which cannot be hardened: F1 is out under T2 only, and
        ' under T1 closing SW suffices.
        Dim e = Evaluate(New Provider With {.HardeningCostA = Nothing, .LineBrokenByT2 = "B"}, "F1")
        Assert.Equal(10D, e.Cost)
        Assert.Equal(0.5 * 4.0 + 0.5 * 12.0, e.Burden, 6)
    End Sub

    <Fact>
    Public Sub BrokenFacilityOnALineMustBeDisconnectedToKeepItPowered()
        ' Depot F3 on B is broken by T2. Not eligible: B is dark under T2 and F1 cannot be served.
        Dim r = Evaluate(New Provider With {.DepotEligible = False}, "F1")
        Assert.Equal(Decimal.MaxValue, r.Cost)
        Assert.Equal(Double.PositiveInfinity, r.Burden)
        ' Eligible: disconnecting it (5) keeps B powered.
        r = Evaluate(New Provider With {.DepotEligible = True}, "F1")
        Assert.Equal(65D, r.Cost)
        Assert.Equal(4.0, r.Burden, 6)
    End Sub

    <Fact>
    Public Sub LineCapacityUpgradeLetsTheSwitchCarryTheLoad()
        ' A exports only 20 kW; F1 needs 30. Upgrading A to 50 kW (30) still beats a generator.
        Dim r = SolveForGrid(New Provider With {.CapacityOnA = True}, "F1")
        Dim a = r.Item1.Domain.PowerLines.Single(Function(L) L.Name = "A")
        Assert.Equal(90D, r.Item2.BaseGrid.TotalCost)
        Assert.Equal(50.0, r.Item2.BaseGrid.GetLineCapacity_kW(a))
    End Sub

End Class
