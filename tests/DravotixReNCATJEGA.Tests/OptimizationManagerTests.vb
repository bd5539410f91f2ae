Imports System.Threading
Imports Dravotix.ANOMLE.CbcSolver
Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.JEGA
Imports Dravotix.ReNCAT.Model

''' <summary>
''' Runs OptimizationManager on a model with four facilities. The model is small enough that all
''' sixteen designs can be evaluated directly, and the run's solutions are checked against that full
''' enumeration.
''' </summary>
Public Class OptimizationManagerTests

    ' One source feeding one line with four facilities; activation costs 100, 200, 400, 800 make
    ' every design's cost unique, so a design is known by its cost. One service, two blocks.
    Private Class SmallModel
        Implements IModelDataProvider(Of Integer), IModelProvider

        ''' <summary>
        ''' Each cost is double the one before, so every subset sums to a different total between 0
        ''' and 1500. For example, facilities 0 and 2 give 500 and no other subset does. byCost
        ''' depends on this, because Dictionary.Add throws on a repeated key.
        ''' </summary>
        Public Shared ReadOnly Costs As Decimal() = {100D, 200D, 400D, 800D}

        Public Function GetModel() As Dravotix.ReNCAT.Model.Model Implements IModelProvider.GetModel
            Return ModelBuilder.FromProvider(Me)
        End Function

        Public Sub AddPowerLines(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddPowerLines
            b.AddPowerLine(1, "L1", 0, False, 0D)
        End Sub
        Public Sub AddPowerSources(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddPowerSources
            b.AddPowerSource(1, "S1", 1000, 1)
        End Sub
        Public Sub AddFacilityCategories(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddFacilityCategories
            b.AddFacilityCategory(1, "Shelter", True)
        End Sub
        Public Sub AddFacilities(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddFacilities
            For i = 0 To 3
                ' Facility i sits 0.01 degrees north and 0.02 degrees west of the one before it
                ' and carries activation cost Costs(i). The other arguments are the same for all
                ' four facilities.
                b.AddFacility(i, "F" & i, 1, 35.0 + 0.01 * i, -106.0 - 0.02 * i, 1, 10, True, 0D, Costs(i))
            Next
        End Sub
        Public Sub AddServiceCategories(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddServiceCategories
            b.AddServiceCategory(1, "Shelter", 1)
        End Sub
        Public Sub SetBenefitLevels(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).SetBenefitLevels
            b.SetBenefitLevel(1, 1, 1)
        End Sub
        Public Sub AddPopulationBlocks(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddPopulationBlocks
            b.AddPopulationBlock(1, "B1", 35.0, -106.0, 1, 100)
            ' B1 has the same coordinates as F0 and B2 the same as F3 (35.03, -106.06), so the
            ' blocks sit at the two ends of the facility row.
            b.AddPopulationBlock(2, "B2", 35.03, -106.06, 1, 300)
        End Sub
        Public Sub AddThreats(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddThreats
            ' The only threat, passed three empty arrays.
            b.AddThreat(1, 1, {}, {}, {})
        End Sub
        Public Sub SetBurdenParameters(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).SetBurdenParameters
            For i = 0 To 3
                ' Facility ids 0 to 3 get identical burden parameters, so the facilities differ
                ' only in location and cost.
                b.SetGridFacilityBurdenParameters(i, 10, 0.01)
            Next
        End Sub
        Public Function ProvideLinearSolverFactory() As Func(Of ISolver) Implements IModelDataProvider(Of Integer).ProvideLinearSolverFactory
            ' Each call to the factory builds a new CbcSolver.
            Return Function() New CbcSolver()
        End Function

        ''' <summary>
        ''' This model has none of the elements the empty methods below would add.
        ''' </summary>
        Public Sub AddSwitches(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddSwitches
        End Sub
        Public Sub AddNonGridFacilities(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddNonGridFacilities
        End Sub
        Public Sub AddNewPowerSourceOptions(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddNewPowerSourceOptions
        End Sub
        Public Sub AddLineCapacityUpgrades(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddLineCapacityUpgrades
        End Sub
        Public Sub AddCountBasedBurdenParameterOverrides(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddCountBasedBurdenParameterOverrides
        End Sub
        Public Sub SetBlockServiceWeights(b As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).SetBlockServiceWeights
        End Sub
    End Class

    ''' <summary>
    ''' A fixed seed, a population of 6 and a cap of 12 generations keep the run short. Evaluation
    ''' and time limits are 0.
    ''' </summary>
    Private Class Options
        Implements IAlgorithmOptionsProvider
        Public ReadOnly Property PopulationSize As Integer = 6 Implements IAlgorithmOptionsProvider.PopulationSize
        Public ReadOnly Property FitnessAssessorName As String = "Layer Rank" Implements IAlgorithmOptionsProvider.FitnessAssessorName
        Public ReadOnly Property ConcurrentEvaluationCount As Integer = 2 Implements IAlgorithmOptionsProvider.ConcurrentEvaluationCount
        Public ReadOnly Property DominationCutoff As Integer = 1 Implements IAlgorithmOptionsProvider.DominationCutoff
        Public ReadOnly Property ShrinkageRate As Double = 0.25 Implements IAlgorithmOptionsProvider.ShrinkageRate
        ''' <summary>
        ''' Twelve generations against three tracked generations lets the first test require more
        ''' reports than the tracked span.
        ''' </summary>
        Public ReadOnly Property MaxGenerationCount As ULong = 12 Implements IAlgorithmOptionsProvider.MaxGenerationCount
        Public ReadOnly Property MaxEvaluations As ULong = 0 Implements IAlgorithmOptionsProvider.MaxEvaluations
        Public ReadOnly Property MaxTimeInSeconds As Integer = 0 Implements IAlgorithmOptionsProvider.MaxTimeInSeconds
        Public ReadOnly Property MutatorName As String = "Random Bit" Implements IAlgorithmOptionsProvider.MutatorName
        Public ReadOnly Property MutationRate As Double = 0.1 Implements IAlgorithmOptionsProvider.MutationRate
        Public ReadOnly Property NicherName As String = "None" Implements IAlgorithmOptionsProvider.NicherName
        Public ReadOnly Property MaxNichedDesignCount As ULong = 0 Implements IAlgorithmOptionsProvider.MaxNichedDesignCount
        Public ReadOnly Property NichingPercentage As Double = 0.01 Implements IAlgorithmOptionsProvider.NichingPercentage
        Public ReadOnly Property CacheNichedDesigns As Boolean = False Implements IAlgorithmOptionsProvider.CacheNichedDesigns
        Public ReadOnly Property MaxNichingCacheSize As ULong = 0 Implements IAlgorithmOptionsProvider.MaxNichingCacheSize
        Public ReadOnly Property CrosserName As String = "Multi-Point" Implements IAlgorithmOptionsProvider.CrosserName
        Public ReadOnly Property CrossoverRate As Double = 0.8 Implements IAlgorithmOptionsProvider.CrossoverRate
        Public ReadOnly Property CrossoverPointCount As UInteger = 1 Implements IAlgorithmOptionsProvider.CrossoverPointCount
        ''' <summary>
        ''' The fixed seed makes the run repeat the same way each time.
        ''' </summary>
        Public ReadOnly Property RandomSeed As Integer = 7 Implements IAlgorithmOptionsProvider.RandomSeed
        Public ReadOnly Property LoggingFileName As String = "" Implements IAlgorithmOptionsProvider.LoggingFileName
        Public ReadOnly Property LogLevel As String = "Quiet" Implements IAlgorithmOptionsProvider.LogLevel
        Public ReadOnly Property PrintEachGeneration As Boolean = False Implements IAlgorithmOptionsProvider.PrintEachGeneration
        Public ReadOnly Property PrintFinalPopulation As Boolean = False Implements IAlgorithmOptionsProvider.PrintFinalPopulation
        Public ReadOnly Property TrackedPercentChange As Double = 0 Implements IAlgorithmOptionsProvider.TrackedPercentChange
        Public ReadOnly Property TrackedGenerations As ULong = 3 Implements IAlgorithmOptionsProvider.TrackedGenerations
    End Class

    ' Reports on the calling thread, unlike Progress(Of T), so a handler can cancel before the next generation.
    Private Class Reporter
        Implements IProgress(Of OptimizationManager.StatusReport)
        ''' <summary>
        ''' Holds every report in arrival order.
        ''' </summary>
        Public ReadOnly Reports As New List(Of OptimizationManager.StatusReport)
        ''' <summary>
        ''' Optional callback run after each report is stored. The cancellation test points it at
        ''' cts.Cancel, so cancellation is requested during the first report.
        ''' </summary>
        Public OnReport As Action
        Public Sub Report(value As OptimizationManager.StatusReport) Implements IProgress(Of OptimizationManager.StatusReport).Report
            Reports.Add(value)
            OnReport?.Invoke()
        End Sub
    End Class

    ''' <summary>
    ''' Describes a design as a predicate that says which facilities are in service.
    ''' </summary>
    Private Class Candidate
        Implements ICandidateDataProvider
        Private ReadOnly _inService As Func(Of Facility, Boolean)
        Public Sub New(inService As Func(Of Facility, Boolean))
            _inService = inService
        End Sub
        Public Function IsFacilityInService(f As Facility) As Boolean Implements ICandidateDataProvider.IsFacilityInService
            Return _inService(f)
        End Function
    End Class

    ''' <summary>
    ''' Records a tag for each of the four manager events, passes in the already built model, and
    ''' blocks until the run ends. It returns the tags in the order raised and the solutions for the
    ''' model's threats.
    ''' </summary>
    Private Shared Function Run(manager As OptimizationManager, model As Dravotix.ReNCAT.Model.Model, reporter As Reporter, cancel As CancellationToken) As (Events As List(Of String), Solutions As List(Of Dravotix.ReNCAT.Results.Solution))
        Dim events As New List(Of String)
        AddHandler manager.OptimizationStarted, Sub(s) events.Add("started")
        AddHandler manager.ModelConstructed, Sub(s, m) events.Add("model")
        AddHandler manager.PostProcessingStarted, Sub(s) events.Add("post")
        ' ok is appended to the tag, so a successful run records "complete True".
        AddHandler manager.OptimizationComplete, Sub(s, ok) events.Add("complete " & ok)
        ' Passing the same Model instance lets the run and the evaluator below work with the same
        ' Facility objects.
        Dim provider As New ModelOnce(model)
        ' Without a synchronization context the events are raised in order on the run's thread.
        Dim context = SynchronizationContext.Current
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim task = manager.RunOptimizationAsync(provider, New Options, reporter, cancel)
        ' The caller's context is restored as soon as the task is returned, so the change lasts no
        ' longer than this call.
        SynchronizationContext.SetSynchronizationContext(context)
        ' task.Result blocks until the run finishes and rethrows any failure wrapped in an
        ' AggregateException.
        Return (events, task.Result.GetSolutions(model.AssessmentModel.Threats).ToList())
    End Function

    Private Class ModelOnce
        Implements IModelProvider
        Private ReadOnly _model As Dravotix.ReNCAT.Model.Model
        Public Sub New(model As Dravotix.ReNCAT.Model.Model)
            _model = model
        End Sub
        Public Function GetModel() As Dravotix.ReNCAT.Model.Model Implements IModelProvider.GetModel
            Return _model
        End Function
    End Class

    <Fact>
    Public Sub RunReturnsTheNonDominatedDesignsWithTheirEvaluatedCostAndBurden()
        Dim model = New SmallModel().GetModel()
        Dim reporter As New Reporter
        Dim run = OptimizationManagerTests.Run(New OptimizationManager, model, reporter, CancellationToken.None)

        ' The events must come in this order, each exactly once.
        Assert.Equal({"started", "model", "post", "complete True"}, run.Events)
        ' GenerationCount must read 1, 2, 3 and so on: one report per generation, with none
        ' skipped or repeated.
        Assert.Equal(Enumerable.Range(1, reporter.Reports.Count), reporter.Reports.Select(Function(r) r.GenerationCount))
        ' More generations than the tracked span: the metrics are fractions on the progress chart's 0 to 500 % scale.
        Assert.True(reporter.Reports.Count > New Options().TrackedGenerations)
        Assert.All(reporter.Reports, Sub(r) Assert.All({r.Density, r.Depth, r.Expanse, r.PercentChange, r.ParetoMetric}, Sub(v) Assert.InRange(v, 0, 5)))
        ' At least one report must show a nonzero change, so the tracked metric is actually
        ' computed.
        Assert.Contains(reporter.Reports, Function(r) r.PercentChange > 0)

        ' Every design of the model, by Dravotix.ReNCAT's evaluator, keyed by cost.
        Dim facilities = model.Domain.AllFacilities.ToList()
        Dim byCost As New Dictionary(Of Decimal, EvaluationResult)
        Using evaluator As New Evaluator(model, model.AssessmentModel.EvaluationBurdenCalculator)
            ' Bit k of mask puts facilities(k) in service. For example, mask 5 (binary 0101)
            ' enables facilities(0) and facilities(2).
            For mask = 0 To 15
                ' Copies the loop variable so that the lambda captures this pass's value.
                Dim m = mask
                Dim r = evaluator.Evaluate(New Candidate(Function(f) (m And (1 << facilities.IndexOf(f))) <> 0))
                ' Add would throw if two designs cost the same, so this also proves the costs are
                ' distinct.
                byCost.Add(r.Cost, r)
            Next
        End Using

        Dim solutions = run.Solutions
        Assert.NotEmpty(solutions)
        ' The model's whole cost/burden front is found, the cheapest design first.
        Dim front = byCost.Values.Where(Function(r) Not byCost.Values.Any(Function(o) o.Cost <= r.Cost AndAlso o.Burden < r.Burden)).Select(Function(r) r.Cost)
        ' The solutions must be exactly the front's costs, one each, in ascending order.
        Assert.Equal(front.OrderBy(Function(c) c), solutions.Select(Function(s) s.Cost))
        For Each s In solutions
            ' The burden must match the evaluator's value to 9 decimal places.
            Assert.Equal(byCost(s.Cost).Burden, s.Burden, 9)
            ' Each solution must carry exactly one grid variant.
            Assert.Equal(1, s.MultiGrid.GridVariants.Count)
            ' No solution may dominate another by being no worse on both cost and burden and
            ' strictly better on one. The strictness keeps s from matching itself.
            Assert.DoesNotContain(solutions, Function(o) o.Cost <= s.Cost AndAlso o.Burden <= s.Burden AndAlso (o.Cost < s.Cost OrElse o.Burden < s.Burden))
        Next
    End Sub

    <Fact>
    Public Sub CancelledRunStopsAfterTheCurrentGeneration()
        Dim model = New SmallModel().GetModel()
        Dim cts As New CancellationTokenSource
        ' Because Reporter runs on the calling thread, Cancel takes effect before the manager
        ' starts the second generation.
        Dim reporter As New Reporter With {.OnReport = AddressOf cts.Cancel}
        Dim run = OptimizationManagerTests.Run(New OptimizationManager, model, reporter, cts.Token)

        ' A cancelled run still goes through post-processing and completes with True.
        Assert.Equal({"started", "model", "post", "complete True"}, run.Events)
        ' Only the first generation is reported.
        Assert.Single(reporter.Reports)
        ' The designs of that single generation are still returned as solutions.
        Assert.NotEmpty(run.Solutions)
    End Sub
End Class
