Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks

Imports JEGA.FrontEnd
Imports JEGA.FrontEnd.Managed

Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Results

''' <summary>
''' Runs one optimization at a time per instance and raises its lifecycle events on the
''' synchronization context captured when the run was started.
''' </summary>
Public Class OptimizationManager

#Region "Events"

    Public Event OptimizationStarted(sender As OptimizationManager)

    Public Event ModelConstructed(sender As OptimizationManager, model As Model.Model)

    Public Event PostProcessingStarted(sender As OptimizationManager)

    Public Event OptimizationComplete(sender As OptimizationManager, success As Boolean)

    ''' <summary>
    ''' Call the OptimizationStarted event using the main sending thread if it exists.
    ''' </summary>
    Protected Sub OnOptimizationStarted()
        ' Post returns without waiting, so a handler reached through the context may run after the
        ' background task has moved on to later steps.
        If MainSyncContext Is Nothing OrElse MainSyncContext Is SynchronizationContext.Current Then
            ' No context, or we are already on the main thread - OK to call directly.
            RaiseEvent OptimizationStarted(Me)
        Else
            ' We are on a background thread, so we need to call this through the sending thread.
            MainSyncContext.Post(Sub() RaiseEvent OptimizationStarted(Me), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Call the ModelConstructed event using the main sending thread if it exists.
    ''' </summary>
    Protected Sub OnModelConstructed(model As Model.Model)
        If MainSyncContext Is Nothing OrElse MainSyncContext Is SynchronizationContext.Current Then
            ' No context, or we are already on the main thread - OK to call directly.
            RaiseEvent ModelConstructed(Me, model)
        Else
            ' We are on a background thread, so we need to call this through the sending thread.
            MainSyncContext.Post(Sub() RaiseEvent ModelConstructed(Me, model), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Call the PostProcessingStarted event using the main sending thread if it exists.
    ''' </summary>
    Protected Sub OnPostProcessingStarted()
        If MainSyncContext Is Nothing OrElse MainSyncContext Is SynchronizationContext.Current Then
            ' No context, or we are already on the main thread - OK to call directly.
            RaiseEvent PostProcessingStarted(Me)
        Else
            ' We are on a background thread, so we need to call this through the sending thread.
            MainSyncContext.Post(Sub() RaiseEvent PostProcessingStarted(Me), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Call the OptimizationComplete event using the main sending thread if it exists.
    ''' </summary>
    Protected Sub OnOptimizationComplete(sucess As Boolean)
        If MainSyncContext Is Nothing OrElse MainSyncContext Is SynchronizationContext.Current Then
            ' No context, or we are already on the main thread - OK to call directly.
            RaiseEvent OptimizationComplete(Me, sucess)
        Else
            ' We are on a background thread, so we need to call this through the sending thread.
            MainSyncContext.Post(Sub() RaiseEvent OptimizationComplete(Me, sucess), Nothing)
        End If
    End Sub
#End Region

#Region "Internal Data Used For Async Methods"
    ''' <summary>
    ''' Captured once per RunOptimizationAsync call. It is Nothing when the caller has no context,
    ''' and then every event is raised on the worker thread.
    ''' </summary>
    Protected Property MainSyncContext As SynchronizationContext
#End Region

    ''' <summary>
    ''' Returns -1 whenever no evaluator is active. The outer check avoids taking the lock while
    ''' idle.
    ''' </summary>
    Public ReadOnly Property EvaluationCount As Integer
        Get
            If _activeEvaluator IsNot Nothing Then
                ' This lock will stall until any in-progress call to IModelEvaluator.EvaluateModel is complete.
                ' At that point, it will update the variable & return. 
                SyncLock _evaluatorLock
                    ' Checked again inside the lock because the background task may clear the
                    ' field between the two checks.
                    If _activeEvaluator IsNot Nothing Then
                        Return _activeEvaluator.EvaluatedCount
                    End If
                End SyncLock
            End If
            ' No active evaluator, or the active evaluator wasn't yet running for the first time, or it has completed. 
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Runs optimization on a given model with parameters specified in SharpJEGA.GeneticAlgorithmOptions object.
    ''' </summary>
    ''' <param name="modelProvider"></param>
    ''' <param name="algorithmOptions"></param>
    ''' <returns></returns>
    Public Function RunOptimization(modelProvider As IModelProvider, algorithmOptions As IAlgorithmOptionsProvider) As ResultsSet
        ' No progress reporter and a token that never cancels. On a thread with a synchronization
        ' context, posted events wait for this thread, which stays blocked here until the run
        ' ends.
        Dim optTask = RunOptimizationAsync(modelProvider, algorithmOptions, Nothing, Nothing)
        optTask.Wait()
        Return optTask.Result
    End Function

    ' Async tasks need to be able to assume the current context is the main thread and proceed under that assumption.
    ' Therefore, this Async method needs to be called on the main thread for correctness.


    Private _startTime As DateTime

    ''' <summary>
    ''' Set before the task starts and cleared on both the success and the failure path.
    ''' </summary>
    Private _running As Boolean = False

    Private Sub GenerateStatusReport(progress As IProgress(Of StatusReport), evaluator As Evaluator, algorithm As MGeneticAlgorithm, statsMonitor As JegaMetricsMonitor)
        Dim status As New StatusReport
        status.GenerationCount = algorithm.GetGenerationNumber
        status.EvaluationCount = evaluator.EvaluatedCount
        status.PopulationSize = algorithm.GetPopulationSize
        status.Density = statsMonitor.Density
        status.Depth = statsMonitor.Depth
        status.Expanse = statsMonitor.Expanse
        status.PercentChange = statsMonitor.PercentChange
        status.ParetoMetric = statsMonitor.ParetoMetric
        progress?.Report(status)
    End Sub

    Private _activeEvaluator As Evaluator
    Private _evaluatorLock As New Object ' Used as _evaluatorlock using implicit locking...

    Public Function RunOptimizationAsync(modelProvider As IModelProvider, algorithmOptions As IAlgorithmOptionsProvider, progress As IProgress(Of StatusReport),
                                         cancel As CancellationToken) As Task(Of ISolutionProvider)
        ' A second call during a run gets an already completed task holding Nothing, and no events
        ' are raised for it.
        If _running Then Return Task.FromResult(Of ISolutionProvider)(Nothing)
        _running = True

        ' Save this thread's synchronization context so events can be raised using this thread
        MainSyncContext = SynchronizationContext.Current
        ' Every exception is caught below, so the task never faults and a failed run yields
        ' Nothing. Cancellation does not fault it either: the algorithm is still finalized and
        ' results are returned.
        Return Task.Run(Function() As ISolutionProvider
                            Try

                                _startTime = Now
                                OnOptimizationStarted()
                                Dim model = modelProvider.GetModel()
                                OnModelConstructed(model)

                                ' JEGA initialization is process-wide and happens only once, so
                                ' later runs keep the logging file name given by the first run.
                                If Not MDriver.IsJEGAInitialized() Then
                                    MDriver.InitializeJEGA(algorithmOptions.LoggingFileName, 2, 0UI,
                                                           MAlgorithmConfig.FatalBehavior.THROW)
                                End If
                                ' Resets the random state on every run from the options seed. A
                                ' seed outside the UInt32 range makes CUInt throw, which ends the
                                ' run as a failure.
                                MDriver.ReSeed(CUInt(algorithmOptions.RandomSeed))

                                Dim problem = New RencatJegaProblem(model)

                                ' For diagnostics...
                                Dim statsMonitor = New JegaMetricsMonitor
                                Dim evalBurdenCalc = model.AssessmentModel.EvaluationBurdenCalculator
                                ' Kept in a field so EvaluationCount can read the count from
                                ' another thread while the run is in progress.
                                _activeEvaluator = New Evaluator(model, problem, evalBurdenCalc)
                                Using evaluator = _activeEvaluator
                                    Using algorithmConfig = LoadAlgorithmConfig(algorithmOptions, evaluator)

                                        Using driver = New MDriver(problem.JegaProblemConfig)
                                            Using algorithm = driver.InitializeAlgorithm(algorithmConfig)
                                                Dim iter = 0 'Used for reporting progress

                                                Dim continueIterating As Boolean = True
                                                ' Cancellation is checked only between iterations,
                                                ' so an iteration that has started always runs to
                                                ' completion. The loop also ends when
                                                ' PerformNextIteration returns False.
                                                While continueIterating
                                                    If cancel.IsCancellationRequested Then Exit While
                                                    iter += 1

                                                    continueIterating = driver.PerformNextIteration(algorithm)
                                                    ' ProgressReport
                                                    GenerateStatusReport(progress, evaluator, algorithm, statsMonitor)
                                                End While

                                                ' If we stopped via cancellation, we need to wait for evaluations in progress to finish before 
                                                ' calling FinalizeAlgorithm.THis is because Approximator might otherwise try to train with missing data,
                                                ' leading to a crash.
                                                Thread.Sleep(200)
                                                ' Raised before FinalizeAlgorithm, which can take
                                                ' noticeable time.
                                                OnPostProcessingStarted()
                                                Dim finalSolutionVector = driver.FinalizeAlgorithm(algorithm)
                                                MDriver.FlushGlobalLogStreams()

                                                statsMonitor.StopMonitoring()
                                                ' Cleared under the lock, so a concurrent
                                                ' EvaluationCount read finishes before the evaluator
                                                ' is disposed.
                                                SyncLock _evaluatorLock
                                                    _activeEvaluator = Nothing ' stops being able to count.
                                                End SyncLock
                                                evaluator.Dispose()

                                                Dim solutionBuilder = New ResultsBuilder(model, finalSolutionVector, problem, evalBurdenCalc)
                                                ' Raised while _running is still True. A handler
                                                ' that runs directly on this thread and starts a new
                                                ' run gets Nothing.
                                                OnOptimizationComplete(True)
                                                _running = False
                                                Return solutionBuilder
                                            End Using
                                        End Using

                                    End Using
                                End Using
                            Catch ex As Exception
                                ' Any failure ends here, including an option name that is missing
                                ' from the OptionNames maps. The exception is written to the trace
                                ' output but not rethrown; only success = False is reported.
                                System.Diagnostics.Trace.TraceError(ex.ToString())
                                _activeEvaluator = Nothing
                                OnOptimizationComplete(False)
                                _running = False
                                Return Nothing
                            End Try
                        End Function)
    End Function

    ''' <summary>
    ''' Every name option must be a key of the matching OptionNames map, otherwise Item throws. Only
    ''' the fitness assessor and the nicher fall back to a default when empty.
    ''' </summary>
    Private Function LoadAlgorithmConfig(options As IAlgorithmOptionsProvider, evaluator As Evaluator) As MAlgorithmConfig

        Dim mEvaluator = New MEvaluator(evaluator)
        Dim cfg As New MAlgorithmConfig(mEvaluator)

        Dim db As MParameterDatabase = cfg.GetParameterDB

        cfg.SetAlgorithmName("ReNCAT MOGA")
        cfg.SetAlgorithmType(MAlgorithmConfig.AlgType.MOGA)
        cfg.SetMainLoopName("duplicate_free")
        cfg.SetInitializerName("unique_random")

        db.AddSizeTypeParam("method.population_size", CUInt(options.PopulationSize))

        Dim assessor = options.FitnessAssessorName
        If String.IsNullOrEmpty(assessor) Then assessor = "Domination Count"
        cfg.SetFitnessAssessorName(OptionNames.FitnessAssessorMap.Item(assessor))


        Dim desiredConcurrency = options.ConcurrentEvaluationCount
        Dim maxConcurrency = Environment.ProcessorCount
        ' A positive value is used as given, and zero or a negative value is counted back from the
        ' processor count. With 8 processors: 3 gives 3, 0 gives 8, -2 gives 6, -10 gives 1 after
        ' clamping, and 12 gives 8.
        Dim concurrency = If(desiredConcurrency > 0, desiredConcurrency, maxConcurrency + desiredConcurrency)
        ' Concurrency needs to be in the interval [1, maxConcurrency]
        concurrency = Math.Max(1, concurrency)
        concurrency = Math.Min(concurrency, maxConcurrency)

        db.AddSizeTypeParam("method.jega.eval_concurrency", CUInt(concurrency))

        ' No reason to use other selectors in our application.
        cfg.SetSelectorName("below_limit")
        db.AddDoubleParam("method.jega.fitness_limit", CDbl(options.DominationCutoff)) ' This parameter is unused...
        ' A ShrinkageRate of 0.25 gives 0.75, so the rate must also be strictly between 0 and 1.
        Dim shrinkagePercentage = 1.0 - options.ShrinkageRate
        db.AddDoubleParam("method.jega.shrinkage_percentage", shrinkagePercentage)  ' Must be strictly between 0 and 1.0
        ' Half the population, but at least 2. CUInt rounds half to even, so a population of 51
        ' gives 26, 3 gives 2, and 50 gives 25.
        db.AddSizeTypeParam("method.jega.minimum_selections", Math.Max(CUInt(0.5 * options.PopulationSize), 2UI))


        cfg.SetCrosserName(OptionNames.CrosserMap.Item(options.CrosserName))
        ' Must be set, else crossing is always false.
        db.AddDoubleParam("method.crossover_rate", options.CrossoverRate)
        db.AddSizeTypeParam("method.jega.num_cross_points", CULng(options.CrossoverPointCount))
        ' Always want 2 offspring per parent generationsSince.
        db.AddSizeTypeParam("method.jega.num_offspring", 2UL)
        db.AddSizeTypeParam("method.jega.num_parents", 2UL) ' Required param, but ignored.

        cfg.SetMutatorName(OptionNames.MutatorMap.Item(options.MutatorName))

        db.AddDoubleParam("method.mutation_rate", options.MutationRate)  ' Must be set...

        Dim genLimit = options.MaxGenerationCount
        ' Zero or less means no generation limit.
        If genLimit <= 0 Then genLimit = ULong.MaxValue
        db.AddSizeTypeParam("method.max_iterations", genLimit)

        Dim evalLimit = options.MaxEvaluations
        ' Zero means no evaluation limit.
        If evalLimit = 0 Then evalLimit = ULong.MaxValue
        db.AddSizeTypeParam("method.max_function_evaluations", evalLimit)

        Dim timeLimit = options.MaxTimeInSeconds
        ' Zero means no time limit. Integer.MaxValue seconds is about 68 years.
        If timeLimit = 0 Then timeLimit = Integer.MaxValue
        db.AddDoubleParam("method.max_time", timeLimit)


        cfg.SetConvergerName("metric_tracker")
        db.AddDoubleParam("method.jega.percent_change", options.TrackedPercentChange)
        db.AddSizeTypeParam("method.jega.num_generations", options.TrackedGenerations)

        Dim Niching = options.NicherName
        If String.IsNullOrEmpty(Niching) Then Niching = "None"
        cfg.SetNichePressureApplicatorName(OptionNames.NichingMethodMap.Item(Niching))

        ' notes for radial niching:
        ' Ensure MO
        ' Niche pressure is ensured by doing things like cost_burden_ratio * costOnSub + (1-cost_burden_ratio)* burdenOnObj (1/5 and 4/5)
        ' Won't hillclimb if too much emphasis on one or the other => No niche pressure.
        ' must have db.AddSizeTypeParam("method.jega.max_designs", number). No default given, so optional in spreadsheet options
        Dim maxDesigns = options.MaxNichedDesignCount
        ' Zero means no limit on niched designs.
        If maxDesigns = 0 Then maxDesigns = UInt64.MaxValue
        db.AddSizeTypeParam("method.jega.max_designs", maxDesigns)

        ' Must be set, else not allowed to repeat designs... (No default in JEGA options)
        Dim dVec As New DoubleVector
        ' The niche vector always holds a single entry.
        dVec.Add(options.NichingPercentage)
        db.AddDoubleVectorParam("method.jega.niche_vector", dVec)
        db.AddBooleanParam("method.jega.cache_niched_designs", options.CacheNichedDesigns)
        Dim maxCache = options.MaxNichingCacheSize
        If maxCache = 0 Then maxCache = UInt64.MaxValue
        db.AddSizeTypeParam("method.jega.max_niche_cache_size", maxCache)

        ' Default log file. Overwrite with user filename later if exists


        Dim jegaTempDir = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' The folder is created if missing. It is used for JEGA data files and as the base for a
        ' relative logging file name. Path.Combine keeps an absolute LoggingFileName unchanged.
        jegaTempDir = Path.Combine(jegaTempDir, "ReNCAT")
        If Not Directory.Exists(jegaTempDir) Then
            Directory.CreateDirectory(jegaTempDir)
        End If


        Dim userFile = options.LoggingFileName
        userFile = If(userFile IsNot Nothing, userFile.Trim(), "")
        If String.IsNullOrEmpty(userFile) Then
            ' An empty name is passed when the user gives no file name or only whitespace.
            cfg.SetLoggingFilename("")
        Else
            userFile = Path.Combine(jegaTempDir, userFile)
            cfg.SetLoggingFilename(userFile)
        End If


        Dim lvl = OptionNames.LogLevelMap.Item(options.LogLevel)
        cfg.SetDefaultLoggingLevel(lvl)
        ' This changes the logging level for the whole process, so the setting also affects later
        ' runs.
        MDriver.ResetGlobalLoggingLevel(lvl)
        db.AddBooleanParam("method.print_each_pop", options.PrintEachGeneration)
        db.AddBooleanParam("method.print_final_data", options.PrintFinalPopulation)
        db.AddStringParam("method.jega.final_data_filename", "finaldata#.dat")
        db.AddBooleanParam("method.print_discards", False)

        ' Directory for data file & final results datafile.
        db.AddStringParam("method.jega.data_directory", jegaTempDir)


        cfg.SetPostProcessorName("null_postprocessor")
        Return cfg

    End Function

    ''' <summary>
    ''' One snapshot is reported after each iteration, including the last one, and only when a
    ''' progress reporter was given.
    ''' </summary>
    Public Structure StatusReport
        Public GenerationCount As Integer
        Public EvaluationCount As Integer
        Public PopulationSize As Integer
        Public Density As Double
        Public Depth As Double
        Public Expanse As Double
        Public ParetoMetric As Double
        Public PercentChange As Double
    End Structure


End Class
